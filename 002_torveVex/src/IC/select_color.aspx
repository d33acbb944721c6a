<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.select_color" %>
<html>
<head><title>Colours</title>
<script type="text/javascript">
function View(c) { document.getElementById('preview').style.background = '#' + c; document.getElementById('hex').value = c; }
function Set(c) { View(c); window.returnValue = c; if (opener) close(); }
</script>
</head>
<body>
<iframe name="colors" src="select_color_inside.aspx" width="100%" height="160" frameborder="0"></iframe>
<p><span id="preview">&nbsp;&nbsp;&nbsp;&nbsp;</span> #<input id="hex" size="6" />
<input type="button" value="Add to the palette" onclick="frames['colors'].location.href = 'select_color_inside.aspx?color=' + encodeURIComponent(document.getElementById('hex').value)" /></p>
<p>Click a colour to view it, double-click to choose it, right-click to delete it.</p>
</body>
</html>
