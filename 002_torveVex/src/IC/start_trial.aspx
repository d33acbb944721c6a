<%@ Page Language="C#" %>
<html>
<head><title>Trial</title></head>
<body>
<p>Your registration was sent. Activate this installation with the details you receive.</p>
<p><a href="activate.aspx">Activate</a></p>
</body>
</html>
