<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.imageBankDialog" %>
<html>
<head><title>Image bank</title>
<script type="text/javascript">
function tool(url) { document.getElementById('images_frame').rows = '60%, 40%'; frames['tools'].location.href = url; }
function pick(name) { var f = new URLSearchParams(location.search).get('field'); if (opener && f) { opener.document.getElementsByName(f)[0].value = name; close(); } }
</script>
</head>
<frameset id="images_frame" rows="100%, 0%">
<frame name="Image_bank" src="image_bank.aspx" />
<frame name="tools" src="image_properties.aspx" />
</frameset>
</html>
