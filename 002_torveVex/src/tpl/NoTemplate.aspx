<%@ Page Language="C#" Inherits="torveVex.NoTemplate" %>
<%@ Register TagPrefix="PC" Namespace="torveVex.pageControls" Assembly="torveVex" %>
<html><head><title>Page settings</title></head>
<body>
<form id="infoForm" runat="server">
<input type="hidden" name="validate" value="1" /><input type="hidden" name="info_id" value='<%# info["info_id"] %>' />
<table>
<tr><td>Title</td><td><input type="text" name="info_title" value='<%# info["info_title"] %>' /></td></tr>
<tr><td>Folder</td><td><asp:DropDownList ID="info_type" runat="server" /></td></tr>
<tr><td>Template</td><td><asp:DropDownList ID="asp_template" runat="server" /></td></tr>
<tr><td>Language</td><td><asp:DropDownList ID="LanguageList" runat="server" /></td></tr>
<tr><td>Publish</td><td><asp:DropDownList ID="publish" runat="server" /></td></tr>
<tr><td>Sort</td><td><input type="text" name="sort" value='<%# info["sort"] %>' /></td></tr>
<tr><td>Link</td><td><input type="text" name="info_link" value='<%# info["info_link"] %>' /></td></tr>
<tr><td>Password</td><td><input type="text" name="password" value='<%# info["page_password"] %>' /></td></tr>
<tr><td>Keywords</td><td><input type="text" name="keywords" value='<%# info["page_keywords"] %>' /></td></tr>
<tr><td></td><td><asp:CheckBox ID="default_page" Text="Folder default page" runat="server" /> <asp:CheckBox ID="main_page" Text="Main page" runat="server" /> <asp:CheckBox ID="menu_view" Text="In menu" runat="server" /> <asp:CheckBox ID="news_item" Text="News item" runat="server" /> <asp:CheckBox ID="main_page_list_item" Text="Main page list item" runat="server" /></td></tr>
<tr><td>Image 1</td><td><input type="text" name="image1" value='<%# info["image1"] %>' /><PC:ImageControlPreview ID="Simage1" runat="server" /></td></tr>
<tr><td>Image 2</td><td><input type="text" name="image2" value='<%# info["image2"] %>' /><PC:ImageControlPreview ID="Simage2" runat="server" /></td></tr>
<tr><td>Image 3</td><td><input type="text" name="image3" value='<%# info["image3"] %>' /><PC:ImageControlPreview ID="Simage3" runat="server" /></td></tr>
<tr><td>Image 4</td><td><input type="text" name="image4" value='<%# info["image4"] %>' /><PC:ImageControlPreview ID="Simage4" runat="server" /></td></tr>
<tr><td>Image 5</td><td><input type="text" name="image5" value='<%# info["image5"] %>' /><PC:ImageControlPreview ID="Simage5" runat="server" /></td></tr>
<tr><td></td><td><input type="submit" value="Save" /></td></tr>
</table>
</form>
</body>
</html>
