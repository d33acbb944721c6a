<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.file_frame" %>
<html>
<head><title>Folders and files</title></head>
<frameset cols="250,*">
<frame name="FolderPanel" src="upload_manager_folders.aspx" />
<frame name="FilePanel" src="files.aspx" />
</frameset>
</html>
