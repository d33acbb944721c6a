<%@ Page Language="C#" Inherits="autoUpdate.default_frame" %>
<html>
<head><title>Update wizard</title></head>
<frameset rows="*"><frame src="default_inside.aspx" /></frameset>
</html>
