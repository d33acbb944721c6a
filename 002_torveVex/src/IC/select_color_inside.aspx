<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.select_color_inside" %>
<html>
<head><title>Palette</title>
<script type="text/javascript">
function View(c) { parent.View(c); }
function Set(c) { parent.Set(c); }
function deleteColor(id) { location.href = 'select_color_inside.aspx?mode=delete&color_id=' + id; }
</script>
</head>
<body oncontextmenu="return false">
<table cellspacing="2"><tr><asp:Label ID="dbColors" runat="server" /></tr></table>
</body>
</html>
