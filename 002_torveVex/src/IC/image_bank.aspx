<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.image_bank" %>
<html>
<head><title>Image bank</title></head>
<frameset cols="220,*">
<frame name="folders" src="image_bank_folders.aspx" />
<frame name="imagesPanel" src="images_panel.aspx?folder_id=0" />
</frameset>
</html>
