<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.PhotoActions" %>
<%@ Register TagPrefix="tv" TagName="texto" Src="texto.ascx" %>
<html>
<head><title>Tools</title></head>
<body>
<p><a href="javascript:parent.run('history.aspx', 'move=-1')">Undo</a> | <a href="javascript:parent.run('history.aspx', 'move=1')">Redo</a>
| <a href="javascript:parent.run('SavePhoto.aspx')">Save</a> | <a href="javascript:parent.run('SavePhoto.aspx', 'Copy=true')">Save as a copy</a></p>
<form onsubmit="return parent.send(this, 'RotatePhoto.aspx')"><select name="Rotation">
<option value="90CW">Rotate 90 right</option><option value="90CCW">Rotate 90 left</option><option value="180">Rotate 180</option>
<option value="FlipH">Flip horizontally</option><option value="FlipV">Flip vertically</option></select> <input type="submit" value="Apply" /></form>
<form onsubmit="this.properties.value = [this.l.value, this.h.value, this.t.value, this.w.value].join(';'); return parent.send(this, 'CropPhoto.aspx')">
Crop: left <input id="l" size="3" /> top <input id="t" size="3" /> width <input id="w" size="3" /> height <input id="h" size="3" />
<input type="hidden" name="properties" /> <input type="submit" value="Crop" /></form>
<form onsubmit="return parent.send(this, 'FilterPhoto.aspx')"><select name="FilterName">
<option>Transperency</option><option>Invert</option><option>Grayscale</option><option>Sharpen</option><option>Blur</option></select> <input type="submit" value="Filter" /></form>
<form onsubmit="return parent.send(this, 'applyimage.aspx')">
Image <input name="BackImage" size="12" /> left <input name="Left" size="3" value="0" /> top <input name="Top" size="3" value="0" />
<label><input type="checkbox" name="saveMode" value="true" /> and save</label> <input type="submit" value="Add image" /></form>
<tv:texto ID="texto1" runat="server" />
</body>
</html>
