<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.IMGpreview" %>
<html>
<head><title>Preview</title></head>
<body><%# media.get_material_string() %></body>
</html>
