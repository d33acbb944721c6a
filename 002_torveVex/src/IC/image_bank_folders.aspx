<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.image_bank_folders" %>
<html>
<head><title>Folders</title>
<script type="text/javascript">
var selected = 0, moving = '';
function show_item(id) { var r = document.getElementById('item_' + id); r.style.display = r.style.display == 'none' ? '' : 'none'; }
function folder_select(n, id) {
  if (moving != '') { location.href = 'image_bank_folders.aspx?mode=move_folder&folder_id=' + moving + '&new_folder_id=' + id; return; }
  selected = id; parent.imagesPanel.location.href = 'images_panel.aspx?folder_id=' + id;
}
</script>
</head>
<body>
<asp:Label ID="lblTree" runat="server" />
<p><a href="javascript:top.tool('folder_new.aspx?folder_id=' + selected)">New folder</a>
| <a href="javascript:moving = selected; void 0">Move folder (then pick its new parent)</a>
| <a href="javascript:location.href = 'image_bank_folders.aspx?mode=delete_folder&folder_id=' + selected">Delete folder</a></p>
</body>
</html>
