<%@ Page Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.BillView" %>
<%@ Register TagPrefix="kit" TagName="back" Src="back.ascx" %>
<html>
<head><title>請求書</title></head>
<body>
  <form runat="server">
    <kit:back runat="server" />
    <p>注文番号 <asp:Label id="OrderIDLabel" runat="server" /></p>
    <p>受注日 <asp:Label id="OrderDateLabel" runat="server" /></p>
    <p>請求日 <asp:Label id="BillDateLabel" runat="server" /></p>
    <p>顧客 <asp:Label id="CustomerNameLabel" runat="server" /></p>
    <p>住所 <asp:Label id="AddressLabel" runat="server" /></p>
    <p>郵便番号 <asp:Label id="PostLabel" runat="server" /></p>
    <p>担当 <asp:Label id="ContactNameLabel" runat="server" /></p>
    <p>電話 <asp:Label id="PhoneLabel" runat="server" /></p>
    <p>FAX <asp:Label id="FaxLabel" runat="server" /></p>
    <asp:DataGrid id="Order_DetailGrid" runat="server" />
    <p>合計 <asp:Label id="TotalPriceLabel" runat="server" /></p>
    <asp:LinkButton id="LinkButton1" runat="server" Text="一覧へ戻る" />
  </form>
</body>
</html>
