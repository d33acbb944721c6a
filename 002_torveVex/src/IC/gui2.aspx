<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.gui2" %>
<html>
<body>Properties of the chosen folder or page show here.</body>
</html>
