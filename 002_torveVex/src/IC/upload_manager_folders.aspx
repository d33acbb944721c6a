<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.upload_manager_folders" %>
<html>
<head><title>Folders</title>
<script type="text/javascript">
var moving = '';
function show_item(id) { var b = document.getElementById('item_' + id); if (b) b.style.display = b.style.display == 'none' ? '' : 'none'; }
function folder_select(n, id) {
  if (moving != '') { location.href = 'upload_manager_folders.aspx?mode=move_folder&folder_id=' + moving + '&new_folder_id=' + id; return; }
  document.getElementById('cur_folder_id').value = id; document.getElementById('cur_counter').value = n; document.getElementById('folder_id').value = id;
  if (parent.FilePanel) parent.FilePanel.location.href = 'files.aspx?folder_id=' + id + '&hyperlink=' + top.hyperlink;
}
</script>
</head>
<body>
<form method="get" action="upload_manager_folders.aspx">
<asp:Label ID="lblTree" runat="server" />
<input type="hidden" name="folder_id" id="folder_id" />
<p>New folder in the selected one: <input name="folder_name" /> <button type="submit" name="mode" value="new_folder">Create</button></p>
<p><button type="button" onclick="moving = document.getElementById('folder_id').value;">Move the selected folder (then pick its new parent)</button>
<button type="submit" name="mode" value="delete_folder">Delete the selected folder</button></p>
</form>
<asp:Label ID="scriptLabel" runat="server" />
</body>
</html>
