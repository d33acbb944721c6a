<%@ Page Language="C#" Inherits="torveVex.info" %>
<%@ Register TagPrefix="PC" Namespace="torveVex.pageControls" Assembly="torveVex" %>
<html>
<head><PC:meta title='<%# Context.Items["info_title"] %>' runat="server" />
<script type="text/javascript">function show_item(id) { var r = document.getElementById('item_' + id); r.style.display = r.style.display == 'none' ? '' : 'none'; }</script>
</head>
<body>
<h1><%# Context.Items["info_title"] %></h1>
<%# new torveVex.MJPageData.siteMap().GetFolderTree() %>
</body>
</html>
