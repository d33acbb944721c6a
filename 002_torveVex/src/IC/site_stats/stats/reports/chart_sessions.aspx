<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.chart_sessions" %>
<table>
<tr><th>Session</th><th>In</th><th>Out</th><th>Time</th></tr>
<asp:Repeater ID="reportTable" runat="server"><ItemTemplate>
<tr><td><a href="#session_route" onclick="panelR('session_route_panel', 'stats/reports/session_route.aspx?session_id=<%# DataBinder.Eval(Container.DataItem, "[session_id].value") %>&');"><%# DataBinder.Eval(Container.DataItem, "[session_id].value") %></a></td><td><%# DataBinder.Eval(Container.DataItem, "[in_date].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[out_date].value") %></td><td><%# DataBinder.Eval(Container.DataItem, "[session_timer].value") %></td></tr>
</ItemTemplate></asp:Repeater>
</table>
