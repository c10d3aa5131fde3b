<%@ Page Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.Default2" %>
<html>
<head><title>メニュー</title></head>
<body>
  <form runat="server">
    <asp:ImageButton id="OrderButton" runat="server" AlternateText="受注" />
    <asp:ImageButton id="ShipButton" runat="server" AlternateText="出荷" />
    <asp:ImageButton id="BillButton" runat="server" AlternateText="請求" />
    <asp:ImageButton id="StockButton" runat="server" AlternateText="在庫" />
  </form>
</body>
</html>
