<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.reports" %>
<html>
<head><title>Reports</title>
<script type="text/javascript">var q = 'reportDate=<%# theyear %>-<%# themonth %>-<%# theday %>&date_format=<%# HttpUtility.UrlEncode(date_format + "") %>&theyear=<%# theyear %>&themonth=<%# "year".Equals(date_format) || "week".Equals(date_format) ? 0 : themonth %>&theday=<%# theday %>&week_id=<%# week_id %>&xtable_name=<%# HttpUtility.UrlEncode(report.Xtable_name + "") %>' + ('<%# HttpUtility.UrlEncode(mailer) %>' == '1' ? '&mailer=1' : ''),
  f = '&filter_mode=<%# HttpUtility.UrlEncode(filter_mode) %>&thefilter=<%# HttpUtility.UrlEncode(theFilter) %>';</script>
<script type="text/javascript" src="stats.js"></script>
</head>
<body>
<p><%# Xsite_url %> <%# visualDate %></p>
<table>
<tr><td>Visits</td><td><%# report.number_of_visits %></td><td>per hour</td><td><%# report.number_of_visits_per_hour_avg %></td></tr>
<tr><td>Unique users</td><td><%# report.uniqe_users %></td><td>per hour</td><td><%# report.uniqe_users_per_hour %></td></tr>
<tr><td>Pages</td><td><%# report.number_of_pages %></td><td>per hour</td><td><%# report.number_of_pages_per_hour_avg %></td></tr>
<tr><td>Pages per visit</td><td><%# report.number_of_pages_per_visit %></td><td>Pages per user</td><td><%# report.pages_per_user %></td></tr>
</table>
<table><tr><%# report.reportListLinks(requestedReports) %></tr></table>
<table><%# report.renderReports(requestedReports) %></table>
</body>
</html>
