<%@ Page Language="C#" Inherits="torveVex.activation_complete" %>
<html>
<head><title>Activation complete</title></head>
<body>
<p>This installation is activated.</p>
<p><a href="default.aspx">Log in</a></p>
</body>
</html>
