<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.gui3" %>
<html>
<body></body>
</html>
