<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.chart_pages" %>
<table>
<tr><th>Page</th><th>Requests</th></tr>
<asp:Repeater ID="reportTable" runat="server"><ItemTemplate>
<tr><td><%# DataBinder.Eval(Container.DataItem, "[file_name].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[number_of_visits].value") %></td></tr>
</ItemTemplate></asp:Repeater>
<tr><td>Pages: <%# total_pages %></td><td><%# total_requests %></td></tr>
</table>
