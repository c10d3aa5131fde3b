<%@ Application Language="C#" Inherits="ASP.NET.KIT.GlobalMobile" %>
