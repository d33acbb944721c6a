<%@ Page Language="C#" Inherits="torveVex.Authenticate" %>
<html>
<head><title>Password</title></head>
<body>
<form method="post">
<table id="passwordTable" runat="server">
<tr><td>This page needs a password. <%= passwordMsg %></td></tr>
<tr><td><input type="password" name="userPassword" /> <input type="submit" value="Enter" /></td></tr>
</table>
</form>
</body>
</html>
