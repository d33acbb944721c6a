<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.chart_IP" %>
<table>
<tr><th>IP</th><th>Country</th><th>Requests</th></tr>
<asp:Repeater ID="reportTable" runat="server"><ItemTemplate>
<tr><td><%# DataBinder.Eval(Container.DataItem, "[IP].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[countryLONG].value") %> (<%# DataBinder.Eval(Container.DataItem, "[country_code].value") %>)</td><td><%# DataBinder.Eval(Container.DataItem, "[number_of_visits].value") %></td></tr>
</ItemTemplate></asp:Repeater>
<tr><td>Addresses: <%# total_pages %></td><td></td><td><%# total_requests %></td></tr>
</table>
