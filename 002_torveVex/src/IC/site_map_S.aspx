<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.site_map_S" %>
<html>
<head><script type="text/javascript" src="menu_array.aspx"></script><script type="text/javascript">
function insert_the_link(l,id,n){document.getElementById('href').value='<%# url %>/<%# Application["FolderSeperator"] %>'+l;}
</script></head>
<body>
<input type="text" id="href" name="href" size="50" value='<%# Server.HtmlEncode(href + "") %>' />
<asp:Label ID="sitemap" runat="server" />
</body>
</html>
