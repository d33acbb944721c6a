<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.chart_referer" %>
<table>
<tr><th>Referer</th><th>Visits</th></tr>
<asp:Repeater ID="reportTable" runat="server"><ItemTemplate>
<tr><td><%# URLDecode(DataBinder.Eval(Container.DataItem, "[ref].value")) %></td><td><%# DataBinder.Eval(Container.DataItem, "[number_of_visits].value") %></td></tr>
</ItemTemplate></asp:Repeater>
<tr><td>Referers: <%# total_pages %></td><td><%# total_requests %></td></tr>
</table>
