<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.uploadwindowReplace" %>
<html>
<head><title>Replace image</title></head>
<body>
<form id="replaceForm" enctype="multipart/form-data" runat="server">
<p><%# IMGSTRTHUMB %> <%# Server.HtmlEncode(file_name) %></p>
<input type="file" id="oFile" runat="server" />
<asp:Button ID="btnUpload" Text="Replace" runat="server" />
<asp:Label ID="lblUploadResult" runat="server" />
</form>
</body>
</html>
