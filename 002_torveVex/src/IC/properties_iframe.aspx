<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.properties_iframe" %>
<html>
<body><iframe name="properties" src='properties.aspx?pop=true&<%# Request.QueryString %>' width="100%" height="400" frameborder="0"></iframe></body>
</html>
