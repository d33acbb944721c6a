<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.welcome" %>
<html>
<body>Welcome. Choose a folder or a page in the tree, or an action in the menu.</body>
</html>
