<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.panel" %>
<html>
<head><title>Statistics panel</title>
<script type="text/javascript">
function show(form) {
  var d = form.theyear.value + '-' + form.themonth.value + '-' + form.theday.value;
  parent.reports.location = 'reports.aspx?validate=1&reportDate=' + d + '&theyear=' + form.theyear.value + '&themonth=' + form.themonth.value + '&theday=' + form.theday.value + '&date_format=' + form.date_format.value;
}
</script>
</head>
<body>
<form id="panelForm" runat="server">
<p><asp:DropDownList ID="theday" runat="server" /> <asp:DropDownList ID="themonth" runat="server" /> <asp:DropDownList ID="theyear" runat="server" />
<select name="date_format"><option value="day">Day</option><option value="week">Week</option><option value="month">Month</option><option value="year">Year</option></select>
<input type="button" value="Show" onclick="show(form)" /></p>
<p>Log database <asp:DropDownList ID="DBlistBox" AutoPostBack="true" OnSelectedIndexChanged="changeConnectionStringLog" runat="server" /></p>
<p>Purge the rows before <input name="older_date" /> <input type="submit" name="mode" value="clear" /></p>
</form>
</body>
</html>
