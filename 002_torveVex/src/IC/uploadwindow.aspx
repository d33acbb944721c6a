<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.uploadwindow" %>
<html>
<head><title>Upload</title></head>
<body>
<form id="uploadForm" enctype="multipart/form-data" runat="server">
<input type="hidden" name="folder_id" value="<%# folder_id %>" />
<input type="file" id="File0" runat="server" /><br /><input type="file" id="File1" runat="server" /><br />
<input type="file" id="File2" runat="server" /><br /><input type="file" id="File3" runat="server" /><br />
<input type="file" id="File4" runat="server" /><br /><input type="file" id="File5" runat="server" /><br />
<input type="file" id="File6" runat="server" /><br /><input type="file" id="File7" runat="server" /><br />
<input type="file" id="File8" runat="server" /><br /><input type="file" id="File9" runat="server" /><br />
<asp:Button ID="btnUpload" runat="server" />
<asp:Panel ID="frmConfirmation" runat="server" />
<asp:Label ID="lblUploadResult" runat="server" />
</form>
</body>
</html>
