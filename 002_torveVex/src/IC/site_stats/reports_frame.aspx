<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.reports_frame" %>
<html>
<head><title>Statistics</title></head>
<frameset rows="110,*"><frame name="panel" src="panel.aspx" /><frame name="reports" src="reports.aspx" /></frameset>
</html>
