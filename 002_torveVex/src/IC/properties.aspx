<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.properties" %>
<html>
<head><title>Page properties</title>
<script type="text/javascript" src="menu_array4.aspx"></script>
<script type="text/javascript" src="menu_array3.aspx"></script>
</head>
<body>
<form id="propertiesForm" runat="server">
<input type="hidden" name="validate" value="1" />
<input type="hidden" name="info_id" value='<%# info_id %>' />
<table>
<tr><td>Title</td><td colspan="3"><input type="text" name="info_title" size="40" value='<%# Server.HtmlEncode(info["info_title"] + "") %>' /></td></tr>
<tr><td>Date</td><td colspan="3"><input type="text" name="info_date" value='<%# info["info_date"] %>' /></td></tr>
<tr><td>Sort</td><td colspan="3"><input type="text" name="sort" size="3" value='<%# info["sort"] %>' /></td></tr>
<tr><td>Link</td><td colspan="3"><input type="text" name="info_link" size="40" value='<%# Server.HtmlEncode(info["info_link"] + "") %>' /> <input type="button" value="::" onclick="getLink('info_link');" /></td></tr>
<tr><td>Password</td><td colspan="3"><input type="text" name="password" value='<%# Server.HtmlEncode(info["page_password"] + "") %>' /></td></tr>
<tr><td>Keywords</td><td colspan="3"><input type="text" name="keywords" size="40" value='<%# Server.HtmlEncode(info["page_keywords"] + "") %>' /></td></tr>
<tr><td>Publish</td><td colspan="3"><asp:DropDownList ID="publish" runat="server" /></td></tr>
<tr><td>Folder</td><td colspan="3"><asp:DropDownList ID="info_type" runat="server" /></td></tr>
<tr><td>Template</td><td colspan="3"><asp:DropDownList ID="asp_template" runat="server" /></td></tr>
<tr><td>Language</td><td colspan="3"><asp:DropDownList ID="LanguageList" runat="server" /></td></tr>
<tr><td></td><td colspan="3"><asp:CheckBox ID="default_page" runat="server" Text="Default page" /> <asp:CheckBox ID="main_page" runat="server" Text="Main page" /> <asp:CheckBox ID="menu_view" runat="server" Text="In menu" /> <asp:CheckBox ID="main_page_list_item" runat="server" Text="Main page list" /> <asp:CheckBox ID="news_item" runat="server" Text="News" /></td></tr>
<asp:PlaceHolder ID="imagePH" runat="server" />
<asp:PlaceHolder ID="textPH" runat="server" />
<asp:Repeater ID="metaTags" runat="server"><ItemTemplate><tr><td><%# DataBinder.Eval(Container.DataItem, "[meta_name].value") %></td><td colspan="3"><input type="text" name='meta_<%# DataBinder.Eval(Container.DataItem, "[meta_name].value") %>' size="40" value='<%# Server.HtmlEncode(DataBinder.Eval(Container.DataItem, "[meta_value].value", "{0}")) %>' /></td></tr></ItemTemplate></asp:Repeater>
<tr><td></td><td colspan="3"><input type="submit" value="Save" /></td></tr>
</table>
</form>
<div id="actionArrow"></div>
<asp:Label ID="Mscript" runat="server" />
<script type="text/javascript"><%# Jscript %></script>
</body>
</html>
