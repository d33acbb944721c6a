<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.chart_info" %>
<table>
<tr><th>Page</th><th>Id</th><th>Requests</th></tr>
<asp:Repeater ID="reportTable" runat="server"><ItemTemplate>
<tr><td><%# DataBinder.Eval(Container.DataItem, "[info_title].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[info_id].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[number_of_visits].value") %></td></tr>
</ItemTemplate></asp:Repeater>
<tr><td>Pages: <%# total_pages %></td><td></td><td><%# total_requests %></td></tr>
</table>
