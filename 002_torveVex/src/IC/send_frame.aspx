<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.send_frame" %>
<html>
<head><title>Sending</title>
<script type="text/javascript">
function add_option(selectName, text, value) { var s = document.getElementById(selectName); s.options[s.options.length] = new Option(text, value); }
function Conclude() { document.getElementById('status').innerHTML = 'Done'; }
</script>
</head>
<body>
<p>Sending to <%# get_list_size(list_id) %> recipients: <span id="status">sending</span></p>
<select id="subscriptions" size="10"></select>
<iframe src="send2.aspx?list_id=<%# list_id %>&amp;email_id=<%# email_id %>&amp;attachments=<%# attachments %>" width="100%" height="80" frameborder="0"></iframe>
</body>
</html>
