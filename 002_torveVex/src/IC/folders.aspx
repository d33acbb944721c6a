<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.folders" %>
<html>
<head><title>Move to folder</title>
<script type="text/javascript">
function show_item(id) { var r = document.getElementById('item_' + id); r.style.display = r.style.display == 'none' ? '' : 'none'; }
function folder_select(n, id) { top.Image_bank.imagesPanel.location.href = 'images_panel.aspx?mode=move&folder_id=' + id + '&material_id=' + new URLSearchParams(location.search).get('material_id'); }
</script>
</head>
<body>
<p>Move the chosen images to:</p>
<asp:Label ID="lblTree" runat="server" />
</body>
</html>
