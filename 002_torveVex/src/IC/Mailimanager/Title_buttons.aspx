<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.Mailimanager.Title_buttons" %>
<html>
<head><title>Mail</title></head>
<body>
<a href="../mailing_lists.aspx" target="items">Mailing lists</a> |
<a href="../mailing_list_information.aspx" target="items">New list</a> |
<a href="../reciepients.aspx" target="items">Recipients</a> |
<a href="../recipient_information.aspx" target="items">New recipient</a>
</body>
</html>
