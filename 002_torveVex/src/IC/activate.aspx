<%@ Page Language="C#" Inherits="torveVex.activate" %>
<html>
<head><title>Activation</title></head>
<body>
<form id="activateForm" runat="server">
<table>
<tr><td>Client id</td><td><input type="text" name="client_id" /></td></tr>
<tr><td>Product key</td><td><input type="text" name="ProductKey" /></td></tr>
<tr><td>Installation id</td><td><input type="text" name="Installation_id" /></td></tr>
<tr><td>Activation code</td><td><input type="text" name="Activation_code" /></td></tr>
<tr><td></td><td><input type="submit" value="Activate" /></td></tr>
</table>
<asp:Label ID="ErrorLBL" runat="server" />
<p><a href="register.aspx">Register</a></p>
</form>
</body>
</html>
