<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.recipient_information_inside" %>
<html>
<head><title>Recipient</title></head>
<body>
<form id="recipientForm" runat="server">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="subscription_id" value="<%# rst["subscription_id"] %>" />
<table>
<tr><td>Email</td><td><input type="text" name="email" value="<%# rst["email"] %>" /></td></tr>
<tr><td>Name</td><td><input type="text" name="name" value="<%# rst["name"] %>" /></td></tr>
<tr><td>List</td><td><asp:DropDownList ID="list_idOBJ" runat="server" /></td></tr>
<tr><td></td><td><input type="submit" value="Save" /></td></tr>
</table>
</form>
</body>
</html>
