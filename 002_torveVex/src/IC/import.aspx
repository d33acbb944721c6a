<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.import" %>
<html>
<head><title>Import recipients</title></head>
<body>
<p><%# log %></p>
<form method="post" action="import.aspx">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="list_id" value="<%# list_id %>" />
<p>CSV text, first line the column names (one of them email):</p>
<textarea name="importFile" rows="15" cols="60"><%# thefile %></textarea>
<p><input type="submit" value="Import" /></p>
</form>
</body>
</html>
