<%@ Page Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.ShipView" %>
<%@ Register TagPrefix="kit" TagName="back" Src="back.ascx" %>
<html>
<head><title>出荷伝票</title></head>
<body>
  <form runat="server">
    <kit:back runat="server" />
    <p>注文番号 <asp:Label id="OrderIDLabel" runat="server" /></p>
    <p>受注日 <asp:Label id="OrderDateLabel" runat="server" /></p>
    <p>出荷日 <asp:Label id="ShipDateLabel" runat="server" /></p>
    <p>顧客 <asp:Label id="CustomerNameLabel" runat="server" /></p>
    <p>住所 <asp:Label id="AddressLabel" runat="server" /></p>
    <p>郵便番号 <asp:Label id="PostLabel" runat="server" /></p>
    <p>担当 <asp:Label id="ContactNameLabel" runat="server" /></p>
    <p>電話 <asp:Label id="PhoneLabel" runat="server" /></p>
    <p>FAX <asp:Label id="FaxLabel" runat="server" /></p>
    <asp:DataGrid id="Order_DetailGrid" runat="server" />
    <asp:LinkButton id="LinkButton1" runat="server" Text="一覧へ戻る" />
  </form>
</body>
</html>
