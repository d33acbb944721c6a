<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.image_properties_S" %>
<html>
<head><title>Image properties</title></head>
<body>
<table>
<tr><td><%# IMGSTRTHUMB %></td><td><%# Server.HtmlEncode(Fname) %><br /><%# width %> x <%# height %>, <%# size %></td></tr>
</table>
<p><a href="uploadwindowReplace.aspx?material_id=<%# Server.UrlEncode(Request.QueryString["material_id"]) %>">Replace the file</a>
| <a href="photoShop.aspx?material_id=<%# Server.UrlEncode(Request.QueryString["material_id"]) %>" target="_blank">Edit</a></p>
<div><%# IMGSTR %></div>
</body>
</html>
