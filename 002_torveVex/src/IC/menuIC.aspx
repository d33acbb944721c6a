<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.menuIC" %>
<html>
<body><iframe name="menuframe" src="menu_iframe.aspx" width="100%" height="30" frameborder="0"></iframe></body>
</html>
