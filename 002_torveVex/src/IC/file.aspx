<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.file" %>
<html>
<head><title>File record</title>
<script type="text/javascript">try { <%# ScriptAction %> } catch (e) { }</script>
</head>
<body>
<form id="fileForm" action="file.aspx" runat="server">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="upload_id" value="<%# upload_id %>" />
<table>
<tr><td>Folder</td><td><asp:DropDownList ID="folder_id_list" runat="server" /></td></tr>
<tr><td>Title</td><td><input name="file_title" value="<%# Server.HtmlEncode(Convert.ToString(file_title)) %>" /></td></tr>
<tr><td>File name in the images folder</td><td><input name="file_name" value="<%# Server.HtmlEncode(Convert.ToString(file_name)) %>" /></td></tr>
<tr><td>Password</td><td><input name="password" value="<%# Server.HtmlEncode(Convert.ToString(password)) %>" /></td></tr>
<tr><td>Entered</td><td><%# date_entered %></td></tr>
<tr><td></td><td><input type="submit" value="Save" /></td></tr>
</table>
</form>
</body>
</html>
