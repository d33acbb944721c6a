<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.hyperlink" %>
<html>
<head><script type="text/javascript" src="menu_array.aspx"></script><script type="text/javascript">
function insert_the_link(l,id,n){document.getElementById('prefix').value='http://';document.getElementById('href').value='<%# url %>/<%# Application["FolderSeperator"] %>'+l;}
</script></head>
<body>
<form id="linkForm" runat="server">
<asp:DropDownList ID="prefix" runat="server" /><input type="text" id="href" name="href" size="50" value='<%# Server.HtmlEncode(href + "") %>' />
<asp:DropDownList ID="target" runat="server" />
</form>
<asp:Label ID="sitemap" runat="server" />
</body>
</html>
