<%@ Page Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.MobileOrderForm" %>
<%@ Register TagPrefix="mobile" Namespace="System.Web.UI.MobileControls" Assembly="MobileControls" %>
<html>
<head><title>受注</title></head>
<body>
  <mobile:Form id="Form1" runat="server">
    <p>顧客 <mobile:SelectionList id="CustomersList" runat="server" /></p>
    <p>担当者 <mobile:SelectionList id="EmployeesList" runat="server" /></p>
    <mobile:Command id="Next1Button" runat="server" Text="次へ" />
  </mobile:Form>
  <mobile:Form id="Form2" runat="server">
    <p>商品 <mobile:SelectionList id="ProductsList" runat="server" /></p>
    <mobile:Command id="Next2Button" runat="server" Text="次へ" CausesValidation="false" />
    <mobile:Command id="ValidateButton" runat="server" Text="注文内容" />
    <mobile:Command id="OrderButton" runat="server" Text="注文" />
  </mobile:Form>
  <mobile:Form id="Form3" runat="server">
    <p><mobile:Label id="ProductName" runat="server" /></p>
    <p><mobile:Label id="InStock" runat="server" /></p>
    <p>数量 <mobile:TextBox id="Quantity" runat="server" /></p>
    <mobile:RequiredFieldValidator id="RequiredFieldValidator1" runat="server" ControlToValidate="Quantity" ErrorMessage="数量を入力してください。" />
    <mobile:RangeValidator id="RangeValidator1" runat="server" ControlToValidate="Quantity" Type="Integer" MinimumValue="1" MaximumValue="1" ErrorMessage="数量が在庫数を超えています。" />
    <mobile:Command id="AddOrderLineButton" runat="server" Text="追加" />
  </mobile:Form>
  <mobile:Form id="OrderValidation" runat="server">
    <mobile:ObjectList id="OrderLines" runat="server">
      <Command Name="Delete" Text="削除" />
    </mobile:ObjectList>
    <mobile:Command id="Back2Button" runat="server" Text="戻る" />
  </mobile:Form>
  <mobile:Form id="Form4" runat="server">
    <mobile:Command id="Back" runat="server" Text="最初へ" />
  </mobile:Form>
</body>
</html>
