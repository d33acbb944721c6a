<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.properties_type" %>
<%@ Register TagPrefix="PC" Namespace="torveVex.pageControls" Assembly="torveVex" %>
<html>
<head><title>Folder properties</title>
<script type="text/javascript" src="menu_array4.aspx"></script>
</head>
<body>
<form id="folderForm" runat="server">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="info_type" value='<%# folder["info_type"] %>' />
<table>
<tr><td>Folder</td><td><%# Iinfo_type %></td></tr>
<tr><td>Name</td><td><input type="text" name="info_type_name" size="40" value='<%# Server.HtmlEncode(folder["info_type_name"] + "") %>' /></td></tr>
<tr><td>Folder name</td><td><input type="text" name="folder_name" size="40" value='<%# Server.HtmlEncode(folder["folder_name"] + "") %>' /></td></tr>
<tr><td>Sort</td><td><input type="text" name="sort" size="3" value='<%# folder["sort"] %>' /></td></tr>
<tr><td>Keywords</td><td><input type="text" name="keywords" size="40" value='<%# Server.HtmlEncode(folder["keywords"] + "") %>' /></td></tr>
<tr><td>Parent</td><td><asp:DropDownList ID="parent_id" runat="server" /></td></tr>
<tr><td>Template</td><td><asp:DropDownList ID="asp_template" runat="server" /></td></tr>
<tr><td>Language</td><td><asp:DropDownList ID="LanguageList" runat="server" /></td></tr>
<tr><td>Image1</td><td><input type="text" name="image1" size="40" value='<%# Server.HtmlEncode(folder["image1"] + "") %>' /> <input type="button" value="::" onclick="getFromImageBank('image1');" /> <PC:ImageControlPreview ID="Simage1" width="30" height="30" runat="server" /></td></tr>
<tr><td>Image2</td><td><input type="text" name="image2" size="40" value='<%# Server.HtmlEncode(folder["image2"] + "") %>' /> <input type="button" value="::" onclick="getFromImageBank('image2');" /> <PC:ImageControlPreview ID="Simage2" width="30" height="30" runat="server" /></td></tr>
<tr><td>Image3</td><td><input type="text" name="image3" size="40" value='<%# Server.HtmlEncode(folder["image3"] + "") %>' /> <input type="button" value="::" onclick="getFromImageBank('image3');" /> <PC:ImageControlPreview ID="Simage3" width="30" height="30" runat="server" /></td></tr>
<tr><td></td><td><input type="submit" value="Save" /></td></tr>
</table>
</form>
<div id="actionArrow"></div>
<asp:Label ID="Mscript" runat="server" />
</body>
</html>
