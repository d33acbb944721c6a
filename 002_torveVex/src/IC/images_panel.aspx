<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.images_panel" %>
<html>
<head><title>Images</title>
<script type="text/javascript">
var folder = '<%= HttpUtility.JavaScriptStringEncode(Request.QueryString["folder_id"] ?? "0") %>';
function chosen() { var a = [], c = document.getElementsByName('material_id'); for (var i = 0; i < c.length; i++) if (c[i].checked) a.push(c[i].value); return a.join(','); }
</script>
</head>
<body>
<p><a href="javascript:top.tool('uploadwindow.aspx?folder_id=' + folder)">Upload</a>
| <a href="javascript:location.href = 'images_panel.aspx?mode=delete&folder_id=' + folder + '&material_id=' + chosen()">Delete chosen</a>
| <a href="javascript:top.tool('folders.aspx?material_id=' + chosen())">Move chosen</a></p>
<table>
<asp:Repeater ID="imageList" runat="server"><ItemTemplate>
<tr><td><input type="checkbox" name="material_id" value="<%# DataBinder.Eval(Container.DataItem, "[material_id].value") %>" /></td>
<td><a href="javascript:void 0" onclick="var s = this.nextSibling; s.style.display = s.style.display ? '' : 'none';"><%# DataBinder.Eval(Container.DataItem, "[IMGstr].value") %></a><span style="display: none"><%# DataBinder.Eval(Container.DataItem, "[IMGstr_original].value") %></span></td>
<td title="<%# Server.HtmlEncode(Convert.ToString(DataBinder.Eval(Container.DataItem, "[TFname].value"))) %>"><%# Server.HtmlEncode(Convert.ToString(DataBinder.Eval(Container.DataItem, "[Xname].value"))) %><br /><%# DataBinder.Eval(Container.DataItem, "[fileSize].value") %></td>
<td><a href="javascript:top.pick('<%# HttpUtility.JavaScriptStringEncode(Convert.ToString(DataBinder.Eval(Container.DataItem, "[file_name].value"))) %>')">Choose</a>
| <a href="javascript:top.tool('image_properties_S.aspx?material_id=<%# DataBinder.Eval(Container.DataItem, "[material_id].value") %>')">Properties</a>
| <a href="IMGpreview_frame.aspx?material_id=<%# DataBinder.Eval(Container.DataItem, "[material_id].value") %>" target="_blank">Preview</a>
| <a href="photoShop.aspx?material_id=<%# DataBinder.Eval(Container.DataItem, "[material_id].value") %>" target="_blank">Edit</a></td></tr>
</ItemTemplate></asp:Repeater>
</table>
</body>
</html>
