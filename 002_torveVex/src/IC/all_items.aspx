<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.all_items" %>
<html>
<head><script type="text/javascript" src="menu_array.aspx"></script></head>
<body><%# new torveVex.MJIDE.TreeView().GetFolderTree(0) %></body>
</html>
