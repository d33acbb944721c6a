<%@ Page Language="C#" AutoEventWireup="false" EnableViewState="false" Inherits="torveVex._default2" %>
<html>
<head><title>Statistics</title>
<script type="text/javascript">var q = 'reportDate=<%# theyear %>-<%# themonth %>-<%# theday %>&date_format=<%# HttpUtility.UrlEncode(date_format + "") %>&theyear=<%# theyear %>&themonth=<%# "year".Equals(date_format) || "week".Equals(date_format) ? 0 : themonth %>&theday=<%# theday %>&week_id=<%# week_id %>&xtable_name=<%# HttpUtility.UrlEncode(report.Xtable_name + "") %>' + ('<%# HttpUtility.UrlEncode(mailer) %>' == '1' ? '&mailer=1' : ''),
  f = '&filter_mode=<%# HttpUtility.UrlEncode(filter_mode) %>&thefilter=<%# HttpUtility.UrlEncode(theFilter) %>';</script>
<script type="text/javascript" src="stats.js"></script>
</head>
<body>
<form id="statsForm" runat="server" onsubmit="date_format.value = DateFormatLst.value; Xtable_name.value = XtableNameLst.value;">
<p><%# Xsite_url %></p>
<p>Date <input name="reportDate" value="<%# visualDate %>" />
<asp:DropDownList ID="DateFormatLst" runat="server">
<asp:ListItem Value="day">Day</asp:ListItem>
<asp:ListItem Value="week">Week</asp:ListItem>
<asp:ListItem Value="month">Month</asp:ListItem>
<asp:ListItem Value="year">Year</asp:ListItem>
</asp:DropDownList>
<asp:DropDownList ID="XtableNameLst" runat="server" />
<input type="hidden" name="date_format" /><input type="hidden" name="Xtable_name" /><input type="hidden" name="validate" value="1" />
<input type="submit" value="Show" /></p>
<table><%# report.DisplayReportList(requestedReports) %></table>
<p>Archive the rows up to <input name="older_date" /><input type="hidden" name="site_id" value="<%# Session["site_id"] %>" />
<input type="submit" name="mode" value="clear" /></p>
<div id="report"><table>
<tr><td>Visits</td><td><%# report.number_of_visits %></td><td>per hour</td><td><%# report.number_of_visits_per_hour_avg %></td></tr>
<tr><td>Unique users</td><td><%# report.uniqe_users %></td><td>per hour</td><td><%# report.uniqe_users_per_hour %></td></tr>
<tr><td>Pages</td><td><%# report.number_of_pages %></td><td>per hour</td><td><%# report.number_of_pages_per_hour_avg %></td></tr>
<tr><td>Pages per visit</td><td><%# report.number_of_pages_per_visit %></td><td>Pages per user</td><td><%# report.pages_per_user %></td></tr>
</table>
<table><%# report.renderReports(requestedReports) %></table></div>
</form>
<form method="post" onsubmit="this.action = '../send_mail.aspx?email=' + encodeURIComponent(this.email.value) + '&amp;date_format=<%# HttpUtility.UrlEncode(date_format + "") %>'; this.bodystr.value = document.getElementById('report').innerHTML;">
<p>Mail this report to <input name="email" /><input type="hidden" name="bodystr" /><input type="hidden" name="validate" value="1" /> <input type="submit" value="Mail" /></p>
</form>
</body>
</html>
