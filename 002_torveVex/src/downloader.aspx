<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.downloader" %>
<html>
<head><title>Download</title></head>
<body>
<form method="post">
<table id="passwordTable" runat="server"><tr><td>Password <%= passwordMsg %></td><td><input type="password" name="userPassword" /></td><td><input type="submit" value="Download" /></td></tr></table>
</form>
</body>
</html>
