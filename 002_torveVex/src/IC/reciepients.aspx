<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.reciepients" %>
<html>
<head><title>Recipients</title></head>
<body>
<p><a href="recipient_information.aspx?list_id=<%# list_by_list_id %>">New recipient</a></p>
<form method="get" action="reciepients.aspx">
<input type="hidden" name="list_id" value="<%# list_by_list_id %>" />
<input type="text" name="keyword" /> <input type="submit" value="Search" />
</form>
<form method="get" action="reciepients.aspx">
<input type="hidden" name="mode" value="multi_action" />
<input type="hidden" name="multi_action_mode" value="delete" />
<input type="hidden" name="list_id" value="<%# list_by_list_id %>" />
<table>
<tr><td></td><td>Email</td><td>Name</td><td>List</td><td>Since</td><td></td></tr>
<asp:Repeater ID="RecList" runat="server"><ItemTemplate>
<tr class="<%# DataBinder.Eval(Container.DataItem, "[className].value") %>">
<td><input type="checkbox" name="deal" value="<%# DataBinder.Eval(Container.DataItem, "[subscription_id].value") %>" /></td>
<td><a href="recipient_information.aspx?subscription_id=<%# DataBinder.Eval(Container.DataItem, "[subscription_id].value") %>"><%# DataBinder.Eval(Container.DataItem, "[email].value") %></a></td>
<td><%# DataBinder.Eval(Container.DataItem, "[name].value") %></td>
<td><%# DataBinder.Eval(Container.DataItem, "[list_name].value") %></td>
<td><%# DataBinder.Eval(Container.DataItem, "[active_date].value") %></td>
<td><a href="reciepients.aspx?mode=delete&amp;list_id=<%# DataBinder.Eval(Container.DataItem, "[list_id].value") %>&amp;subscription_id=<%# DataBinder.Eval(Container.DataItem, "[subscription_id].value") %>">Delete</a></td>
</tr>
</ItemTemplate></asp:Repeater>
</table>
<input type="submit" value="Delete selected" />
</form>
<p>Page <%# rst.CurrentPage %> of <%# rst.PagesCount %> (<%# rst.recordcount %> recipients)
<a href="reciepients.aspx?list_id=<%# list_by_list_id %>&amp;page_number=<%# rst.CurrentPage - 1 %>">Previous</a>
<a href="reciepients.aspx?list_id=<%# list_by_list_id %>&amp;page_number=<%# rst.CurrentPage + 1 %>">Next</a></p>
</body>
</html>
