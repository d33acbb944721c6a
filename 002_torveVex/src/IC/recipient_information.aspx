<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.recipient_information" %>
<html>
<head><title>Recipient</title></head>
<body>
<iframe name="recipient" src="reciepient_information_inner.aspx?<%# Request.QueryString %>" width="100%" height="300" frameborder="0"></iframe>
</body>
</html>
