<%@ Page Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.StockForm" %>
<%@ Register TagPrefix="kit" TagName="Header" Src="Header.ascx" %>
<html>
<head><title>在庫</title></head>
<body>
  <form runat="server">
    <kit:Header runat="server" />
    <asp:DataGrid id="InventoryGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true"
        OnEditCommand="Edit" OnUpdateCommand="Update" OnCancelCommand="Cancel">
      <Columns>
        <asp:EditCommandColumn EditText="編集" UpdateText="更新" CancelText="取消" />
        <asp:BoundColumn DataField="ProductID" HeaderText="商品番号" ReadOnly="true" />
        <asp:BoundColumn DataField="ProductName" HeaderText="商品名" ReadOnly="true" />
        <asp:TemplateColumn HeaderText="在庫">
          <ItemTemplate><%# DataBinder.Eval(Container.DataItem, "Stock") %></ItemTemplate>
          <EditItemTemplate><asp:TextBox id="QuantityOnGrid" runat="server" Text='<%# DataBinder.Eval(Container.DataItem, "Stock") %>' /></EditItemTemplate>
        </asp:TemplateColumn>
        <asp:BoundColumn DataField="Price" HeaderText="単価" ReadOnly="true" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
