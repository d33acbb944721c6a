<%@ Page Language="C#" Inherits="torveVex.relogin" %>
<html>
<head><title>Logged out</title></head>
<body>
<p>You are logged out.</p>
<p><a href="<%= defaultPath %>">Log in again</a></p>
</body>
</html>
