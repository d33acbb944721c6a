<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.content" %>
<html>
<head><title>Newsletter</title></head>
<body>
<form method="post" action="content.aspx">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="list_id" value="<%# list_id %>" />
<table>
<tr><td>Subject</td><td><input type="text" name="subject" /></td></tr>
<tr><td>From</td><td><input type="text" name="email_address" /></td></tr>
<tr><td>Body</td><td><textarea name="content" rows="15" cols="60"></textarea></td></tr>
<tr><td></td><td><label><input type="checkbox" name="html" value="1" /> HTML</label></td></tr>
<tr><td>Or the page at</td><td><input type="text" name="page_url" /></td></tr>
<tr><td>Content base</td><td><input type="text" name="content_base" /></td></tr>
<tr><td></td><td><input type="submit" value="Save and send" /></td></tr>
</table>
</form>
</body>
</html>
