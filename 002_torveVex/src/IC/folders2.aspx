<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.folders2" %>
<html>
<head><title>Mailing lists</title>
<script type="text/javascript">
function show_item(id) { var t = document.getElementById('item_' + id); t.style.display = t.style.display == 'none' ? '' : 'none'; }
function selectI(n) { }
function SelectList(id) { parent.items.location.href = 'mailing_list_information.aspx?list_id=' + id; }
function SelectAllList() { parent.items.location.href = 'mailing_lists.aspx'; }
</script>
</head>
<body>
<asp:Label ID="lblTree" runat="server" />
</body>
</html>
