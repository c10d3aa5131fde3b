<%@ Control Language="C#" AutoEventWireup="false" Inherits="ASP.NET.KIT.back" %>
<div><asp:ImageButton id="ImageButton1" runat="server" AlternateText="戻る" CausesValidation="false" /></div>
