<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.hyperlink" %>
<html>
<head><script type="text/javascript" src="menu_array.aspx"></script><script type="text/javascript">
function insert_the_link(l,id,n){document.getElementById('prefix').value='http://';document.getElementById('href').value='<%# url %>/<%# Application["FolderSeperator"] %>'+l;}
function set_the_link(){var f=new URLSearchParams(location.search).get('field'),e=opener&&f&&opener.document.getElementsByName(f)[0],t;if(!e)return;
e.value=document.getElementById('prefix').value+document.getElementById('href').value;t=e.form&&e.form.elements.namedItem('target');if(t)t.value=document.getElementById('target').value;close();}
</script></head>
<body>
<form id="linkForm" runat="server" onsubmit="set_the_link();return false;">
<asp:DropDownList ID="prefix" runat="server" /><input type="text" id="href" name="href" size="50" value='<%# Server.HtmlEncode(href + "") %>' />
<asp:DropDownList ID="target" runat="server" /> <input type="button" value="OK" onclick="set_the_link();" />
</form>
<asp:Label ID="sitemap" runat="server" />
</body>
</html>
