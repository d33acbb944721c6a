<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.content_frame_ltr" %>
<html>
<frameset cols="250,*"><frame name="items" src="all_items.aspx"><frame name="main" src="main_frame.aspx"></frameset>
</html>
