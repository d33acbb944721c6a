<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.send_mail" %>
<html>
<head><title>Mail the report</title></head>
<body>
<form method="post" onsubmit="this.action = 'send_mail.aspx?email=' + encodeURIComponent(this.email.value) + '&amp;date_format=' + encodeURIComponent(this.date_format.value)">
<input type="hidden" name="validate" value="1" />
<table>
<tr><td>To</td><td><input type="text" name="email" /></td></tr>
<tr><td>Period</td><td><input type="text" name="date_format" /></td></tr>
<tr><td>Report</td><td><textarea name="bodystr" rows="15" cols="60"></textarea></td></tr>
<tr><td></td><td><input type="submit" value="<%= Bname %>" /></td></tr>
</table>
</form>
</body>
</html>
