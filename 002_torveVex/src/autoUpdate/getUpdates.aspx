<%@ Page Language="C#" Inherits="autoUpdate.getUpdates" %>
<html>
<head><title>Update wizard</title>
<script type="text/javascript">
var next = 0;
// Called at load and by each ftp.aspx page when its file is done: hands the next file of the list to ftp.aspx.
function getFile() {
  var list = document.getElementById("files").options;
  var done = list.length ? Math.round(100 * next / list.length) + "%" : "100%";
  document.getElementById("progress").width = done;
  document.getElementById("percent").value = done;
  if (next < list.length) document.getElementById("download").src = "ftp.aspx?fileName=" + encodeURIComponent(list[next++].text);
  else document.getElementById("finish").style.display = "inline";
}
</script>
</head>
<body onload="getFile()">
<form runat="server">
<p>Files on the update server:</p>
<asp:ListBox id="files" runat="server" Rows="10" />
<p>Downloaded:</p>
<textarea id="filename" rows="10" cols="60"></textarea>
<table width="300" border="1"><tr><td id="progress" width="0%" bgcolor="blue">&nbsp;</td><td></td></tr></table>
<input id="percent" value="0%" size="5" />
<span id="finish" style="display:none">Update complete.</span>
<iframe id="download" width="0" height="0" frameborder="0"></iframe>
</form>
</body>
</html>
