<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.photoShop" %>
<html>
<head><title>Photo editor</title>
<script type="text/javascript">
var material_id = '<%# material_id %>';
function run(page, query) { frames['photo'].location.href = page + '?material_id=' + material_id + (query ? '&' + query : ''); }
function send(f, page) {
  var q = [];
  for (var i = 0; i < f.elements.length; i++) {
    var e = f.elements[i];
    if (e.name && e.name.indexOf('__') != 0 && e.name.indexOf('$') < 0 && (e.type != 'checkbox' || e.checked)) q.push(e.name + '=' + encodeURIComponent(e.value));
  }
  run(page, q.join('&'));
  return false;
}
</script>
</head>
<frameset cols="*,360">
<frame name="photo" src="photo.aspx?material_id=<%# material_id %>" />
<frameset rows="*,80">
<frame name="actions" src="PhotoActions.aspx" />
<frame name="resize" src="Resize.aspx" />
</frameset>
</frameset>
</html>
