<%@ Page Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.ShippingForm" %>
<%@ Register TagPrefix="kit" TagName="Header" Src="Header.ascx" %>
<html>
<head><title>出荷</title></head>
<body>
  <form runat="server">
    <kit:Header runat="server" />
    <asp:DataGrid id="OrderGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true">
      <PagerStyle Mode="NumericPages" />
      <Columns>
        <asp:BoundColumn DataField="OrderID" HeaderText="注文番号" />
        <asp:BoundColumn DataField="CustomerName" HeaderText="顧客" />
        <asp:BoundColumn DataField="Name" HeaderText="担当者" />
        <asp:BoundColumn DataField="OrderDate" HeaderText="受注日" />
        <asp:ButtonColumn CommandName="Ship" Text="出荷" HeaderText="出荷日" />
      </Columns>
    </asp:DataGrid>
  </form>
</body>
</html>
