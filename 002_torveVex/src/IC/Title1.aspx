<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.Title1" %>
<html>
<body><b><%# new torveVex.MJIDE.siteInfo().site_name(Session["site_id"]) %></b> <a href='<%# systemURL %>/mainpage.aspx' target="_blank">Site</a></body>
</html>
