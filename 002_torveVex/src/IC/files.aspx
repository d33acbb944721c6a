<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.files" %>
<html>
<head><title>Files</title></head>
<body>
<p><a href="file.aspx?folder_id_list=<%# folder_id %>" target="FileProps">New file record</a></p>
<table>
<asp:Repeater ID="BinList" runat="server"><ItemTemplate>
<tr><td><a href="file.aspx?upload_id=<%# DataBinder.Eval(Container.DataItem, "[upload_id].value") %>" target="FileProps"><%# Server.HtmlEncode(Convert.ToString(DataBinder.Eval(Container.DataItem, "[file_title].value"))) %></a></td>
<td><%# Server.HtmlEncode(Convert.ToString(DataBinder.Eval(Container.DataItem, "[file_name].value"))) %></td>
<td><a href="upload_preview.aspx?upload_id=<%# DataBinder.Eval(Container.DataItem, "[upload_id].value") %>" target="_blank">Preview</a></td>
<td><a href="../downloader.aspx?file_id=<%# DataBinder.Eval(Container.DataItem, "[upload_id].value") %>" target="_blank">Download</a></td>
<td><a href="files.aspx?mode=delete&amp;upload_id=<%# DataBinder.Eval(Container.DataItem, "[upload_id].value") %>&amp;folder_id=<%# DataBinder.Eval(Container.DataItem, "[folder_id].value") %>">Delete</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
</body>
</html>
