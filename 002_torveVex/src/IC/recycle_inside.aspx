<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.recycle_inside" %>
<html>
<head><script type="text/javascript">function reloadTree(){if(top!=window)top.reloadTree();}</script></head>
<body>
<table>
<tr><th>Title</th><th>Folder</th><th>Language</th><th>Date</th><th></th></tr>
<asp:Repeater ID="BinList" runat="server"><ItemTemplate>
<tr><td><%# Server.HtmlEncode(DataBinder.Eval(Container.DataItem, "[info_title].value", "{0}")) %></td><td><%# DataBinder.Eval(Container.DataItem, "[info_type].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[language_id].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[date_entered].value") %></td>
<td><a href='recycle_inside.aspx?mode=restore&info_id=<%# DataBinder.Eval(Container.DataItem, "[info_id].value") %>'>Restore</a> <a href='recycle_inside.aspx?mode=delete&info_id=<%# DataBinder.Eval(Container.DataItem, "[info_id].value") %>'>Delete</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
<%# reloadScript %>
</body>
</html>
