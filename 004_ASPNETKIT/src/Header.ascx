<%@ Control Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.Header" %>
<div><asp:ImageButton id="ImageButton1" runat="server" AlternateText="メニュー" CausesValidation="false" /></div>
