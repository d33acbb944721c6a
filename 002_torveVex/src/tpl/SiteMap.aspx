<%@ Page Language="C#" Inherits="torveVex.info" %>
<%@ Register TagPrefix="PC" Namespace="torveVex.pageControls" Assembly="torveVex" %>
<html>
<head><PC:meta title='<%# Context.Items["info_title"] %>' runat="server" />
<style type="text/css">tbody { display: table-row-group !important; }</style>
</head>
<body>
<h1><%# Context.Items["info_title"] %></h1>
<%# new torveVex.MJPageData.siteMap().GetFolderTree() %>
</body>
</html>
