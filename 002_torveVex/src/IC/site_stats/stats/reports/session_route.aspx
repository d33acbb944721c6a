<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.session_route" %>
<table>
<tr><th>Page</th><th>File</th><th>Time</th></tr>
<asp:Repeater ID="reportTable" runat="server"><ItemTemplate>
<tr><td><%# DataBinder.Eval(Container.DataItem, "[info_title].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[file_name].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[date_entered].value") %></td></tr>
</ItemTemplate></asp:Repeater>
<tr><td>Requests: <%# total_pages %></td></tr>
</table>
