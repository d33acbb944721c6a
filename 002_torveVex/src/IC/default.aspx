<%@ Page Language="C#" Inherits="torveVex._default1" %>
<html>
<head><title>Login</title>
<script type="text/javascript">function open_panel(){ top.location.href = 'main.aspx'; }</script>
</head>
<body <%# bodystr %>>
<form id="loginForm" runat="server">
<table id="loginTBL" runat="server">
<tr><td>Email</td><td><asp:TextBox ID="email" runat="server" /></td></tr>
<tr><td>Password</td><td><asp:TextBox ID="password" TextMode="Password" runat="server" /></td></tr>
<tr><td></td><td><asp:CheckBox ID="remember" Text="Remember me" runat="server" /></td></tr>
<tr><td>Language</td><td><asp:DropDownList ID="LNGlist" AutoPostBack="true" OnSelectedIndexChanged="LNGlist_Change" runat="server">
<asp:ListItem Value="en-GB">English</asp:ListItem>
<asp:ListItem Value="he-IL">Hebrew</asp:ListItem>
</asp:DropDownList></td></tr>
<tr><td></td><td><asp:ImageButton ID="LGBTN" ImageUrl="../app_images/login.gif" AlternateText="Login" OnClick="LGBTN_Click" runat="server" /></td></tr>
</table>
<table id="sitesTBL" runat="server">
<tr><td><asp:DropDownList ID="lstSites" runat="server" /></td>
<td><asp:ImageButton ID="SITEBTN" ImageUrl="../app_images/enter.gif" AlternateText="Enter" OnClick="SITEBTN_Click" runat="server" /></td></tr>
</table>
<table id="splashTBL" runat="server"><tr><td><a href="main.aspx">Open the editor</a></td></tr></table>
<div id="alertDiv"><asp:Label ID="alert" runat="server" /><%# ERRMSG %></div>
</form>
</body>
</html>
