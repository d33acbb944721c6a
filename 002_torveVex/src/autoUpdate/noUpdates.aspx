<%@ Page Language="C#" %>
<html>
<head><title>Update wizard</title></head>
<body>No updates are available.</body>
</html>
