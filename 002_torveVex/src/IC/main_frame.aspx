<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.main_frame" %>
<html>
<frameset rows="50%,*"><frame name="work" src="welcome.aspx" onload="top.joinPage(this.contentWindow)"><frame name="props" src="gui2.aspx"></frameset>
</html>
