<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.content_frame_rtl" %>
<html dir="rtl">
<frameset cols="*,250"><frame name="main" src="main_frame.aspx"><frame name="items" src="all_items.aspx"></frameset>
</html>
