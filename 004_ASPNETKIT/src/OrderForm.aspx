<%@ Page Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.OrderForm" %>
<%@ Register TagPrefix="kit" TagName="Header" Src="Header.ascx" %>
<html>
<head><title>受注</title></head>
<body>
  <form runat="server">
    <kit:Header runat="server" />
    <p>顧客 <asp:DropDownList id="Customer" runat="server" /></p>
    <p>担当者 <asp:DropDownList id="Employee" runat="server" /></p>
    <p>商品 <asp:DropDownList id="Product" runat="server" AutoPostBack="true" />
      単価 <asp:Label id="Price" runat="server" />
      在庫 <asp:Label id="InStock" runat="server" /></p>
    <p>数量 <asp:TextBox id="Quantity" runat="server" />
      <asp:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="Quantity" ErrorMessage="数量を入力してください。" />
      <asp:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="Quantity" Type="Integer" MinimumValue="1" MaximumValue="1" ErrorMessage="数量が在庫数を超えています。" />
      <asp:Button id="AddOrderLine" runat="server" Text="追加" /></p>
    <p><asp:Label id="ErrorMsg" runat="server" /></p>
    <asp:DataGrid id="OrderGrid" runat="server" AutoGenerateColumns="false"
        OnEditCommand="Edit" OnUpdateCommand="Update" OnCancelCommand="Cancel" OnDeleteCommand="Delete">
      <Columns>
        <asp:EditCommandColumn EditText="編集" UpdateText="更新" CancelText="取消" />
        <asp:ButtonColumn CommandName="Delete" Text="削除" CausesValidation="false" />
        <asp:BoundColumn DataField="ProductID" HeaderText="商品番号" ReadOnly="true" />
        <asp:BoundColumn DataField="Price" HeaderText="単価" ReadOnly="true" />
        <asp:TemplateColumn HeaderText="数量">
          <ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Quantity") %></ItemTemplate>
          <EditItemTemplate>
            <asp:TextBox id="QuantityBox" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Quantity") %>' /><asp:RangeValidator runat="server" ControlToValidate="QuantityBox" Type="Integer" MinimumValue="1" MaximumValue="1" ErrorMessage="数量が在庫数を超えています。" />
          </EditItemTemplate>
        </asp:TemplateColumn>
      </Columns>
    </asp:DataGrid>
    <asp:Button id="OrderConfirm" runat="server" Text="注文確定" Enabled="false" CausesValidation="false" />
  </form>
</body>
</html>
