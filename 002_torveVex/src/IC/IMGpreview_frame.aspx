<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.IMGpreview_frame" %>
<html>
<head><title>Preview</title></head>
<body>
<p><%# Server.HtmlEncode(media.fileName) %> (<%# media.width %> x <%# media.height %>)</p>
<iframe src="IMGpreview.aspx?material_id=<%# media.material_id %>" width="100%" height="90%" frameborder="0"></iframe>
</body>
</html>
