<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.FileManagerDialog" %>
<html>
<head><title>Upload manager</title>
<script type="text/javascript">var hyperlink = '<%# HttpUtility.JavaScriptStringEncode(hyperlink) %>';</script>
</head>
<frameset rows="*,200">
<frame name="all_items" src="file_frame.aspx" />
<frame name="FileProps" src="file.aspx" />
</frameset>
</html>
