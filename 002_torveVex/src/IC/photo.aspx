<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.Photo" %>
<html>
<head><title>Photo</title></head>
<body>
<p><%# width %> x <%# height %></p>
<%# EditPhoto.get_material_string() %>
</body>
</html>
