<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.Mailmanager.main_frame" %>
<html>
<head><title>Mailing lists</title></head>
<frameset rows="30,*">
<frame name="title" src="../Mailimanager/Title_buttons.aspx" />
<frameset cols="220,*">
<frame name="folders" src="../folders2.aspx" />
<frame name="items" src="../mailing_lists.aspx" />
</frameset>
</frameset>
</html>
