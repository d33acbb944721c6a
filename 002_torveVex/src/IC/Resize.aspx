<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.Resize" %>
<html>
<head><title>Resize</title></head>
<body>
<form onsubmit="this.properties.value = this.w.value + ';' + this.h.value; return parent.send(this, 'resizePhoto.aspx')">
Width <input id="w" size="4" /> height <input id="h" size="4" /><input type="hidden" name="properties" />
<label><input type="checkbox" name="saveMode" value="true" /> and save</label> <input type="submit" value="Resize" /></form>
</body>
</html>
