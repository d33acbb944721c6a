<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.recycle" %>
<html>
<body>
<a href="recycle_inside.aspx?mode=restore" target="bin">Restore all</a> | <a href="recycle_inside.aspx?mode=delete" target="bin" onclick="return confirm('Delete all?')">Delete all</a><br>
<iframe name="bin" src="recycle_inside.aspx" width="100%" height="400" frameborder="0"></iframe>
</body>
</html>
