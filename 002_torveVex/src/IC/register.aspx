<%@ Page Language="C#" Inherits="torveVex.register" %>
<html>
<head><title>Register</title></head>
<body>
<form id="registerForm" runat="server">
<table>
<tr><td>Email</td><td><asp:TextBox ID="email" runat="server" /></td></tr>
<tr><td>Name</td><td><asp:TextBox ID="client_name" runat="server" /></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="password" TextMode="Password" runat="server" /></td></tr>
<tr><td></td><td><input type="submit" value="Register" /></td></tr>
</table>
</form>
</body>
</html>
