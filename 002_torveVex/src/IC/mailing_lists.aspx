<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.mailing_lists" %>
<html>
<head><title>Mailing lists</title></head>
<body>
<%# JSCRIPT %>
<p><a href="mailing_list_information.aspx">New list</a></p>
<form method="get" action="mailing_lists.aspx">
<input type="hidden" name="mode" value="multi_action" />
<input type="hidden" name="action" value="delete" />
<table>
<tr><td></td><td>Name</td><td>Created</td><td></td></tr>
<asp:Repeater ID="RecList" runat="server"><ItemTemplate>
<tr class="<%# DataBinder.Eval(Container.DataItem, "[className].value") %>">
<td><input type="checkbox" name="deal" value="<%# DataBinder.Eval(Container.DataItem, "[list_id].value") %>" /></td>
<td><a href="mailing_list_information.aspx?list_id=<%# DataBinder.Eval(Container.DataItem, "[list_id].value") %>"><%# DataBinder.Eval(Container.DataItem, "[list_name].value") %></a></td>
<td><%# DataBinder.Eval(Container.DataItem, "[date_entered].value") %></td>
<td><a href="reciepients.aspx?list_id=<%# DataBinder.Eval(Container.DataItem, "[list_id].value") %>">Recipients</a>
<a href="mailing_lists.aspx?mode=delete&amp;list_id=<%# DataBinder.Eval(Container.DataItem, "[list_id].value") %>">Delete</a></td>
</tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="Delete selected" />
</form>
<p>Page <%# rst.CurrentPage %> of <%# rst.PagesCount %> (<%# rst.recordcount %> lists)
<a href="mailing_lists.aspx?page_number=<%# rst.CurrentPage - 1 %>">Previous</a>
<a href="mailing_lists.aspx?page_number=<%# rst.CurrentPage + 1 %>">Next</a></p>
</body>
</html>
