<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.send1" %>
<html>
<head><title>Send newsletter</title>
<script type="text/javascript">
function go(list_id, email_id) {
  var s = document.getElementById('list_idOBJ'), a = [];
  for (var i = 0; i < s.options.length; i++) if (s.options[i].selected) a.push(s.options[i].value);
  location.href = 'send_frame.aspx?list_id=' + list_id + '&email_id=' + email_id + '&attachments=' + a.join(',');
}
</script>
</head>
<body>
<form id="sendForm" runat="server">
<table>
<tr><td>Subject</td><td><%# rst["subject"] %></td></tr>
<tr><td>From</td><td><%# rst["email_address"] %></td></tr>
<tr><td>Recipients</td><td><%# get_list_size(rst["list_id"]) %></td></tr>
<tr><td>Attachments</td><td><asp:ListBox ID="list_idOBJ" SelectionMode="Multiple" runat="server" /></td></tr>
<tr><td></td><td><input type="button" value="Send" onclick="go('<%# rst["list_id"] %>', '<%# rst["email_id"] %>')" /></td></tr>
</table>
</form>
</body>
</html>
