<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.folder_new" %>
<html>
<head><title>New folder</title>
<script type="text/javascript"><%# func %></script>
</head>
<body>
<form method="get" action="folder_new.aspx">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="folder_id" value="<%# Server.HtmlEncode(Convert.ToString(folder_id)) %>" />
New folder: <input type="text" name="folder_name" /> <input type="submit" value="Create" />
</form>
</body>
</html>
