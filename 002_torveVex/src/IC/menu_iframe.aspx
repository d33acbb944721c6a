<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.menu_iframe" %>
<html>
<body><asp:Xml ID="output" runat="server" TransformSource="xml/menu.xsl" /></body>
</html>
