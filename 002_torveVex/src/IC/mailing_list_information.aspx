<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.mailing_list_information" %>
<html>
<head><title>Mailing list</title></head>
<body>
<form method="post" action="mailing_list_information.aspx">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="list_id" value="<%# rst["list_id"] %>" />
<table>
<tr><td>Name</td><td><input type="text" name="list_name" value="<%# rst["list_name"] %>" /></td></tr>
<tr><td>Description</td><td><textarea name="list_description"><%# rst["list_description"] %></textarea></td></tr>
<tr><td></td><td><input type="submit" value="Save" /></td></tr>
</table>
</form>
</body>
</html>
