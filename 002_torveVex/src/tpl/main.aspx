<%@ Page Language="C#" Inherits="torveVex.info" %>
<%@ Register TagPrefix="PC" Namespace="torveVex.pageControls" Assembly="torveVex" %>
<html>
<head>
<PC:meta title='<%# Context.Items["info_title"] %>' runat="server" />
<script type="text/javascript">
function hideMenu(){document.getElementById('RightMenuActive').style.display='none';}
function unlockControl(id){var s=document.getElementById(id);s.contentEditable='true';s.focus();}
</script>
</head>
<body>
<PC:ManagerMenu runat="server" />
<asp:Repeater DataSource='<%# ((torveVex.MJPageData.InfoItem)Context.Items["getdata"]).getMenu() %>' runat="server"><ItemTemplate><a href='<%# DataBinder.Eval(Container.DataItem, "[Xlink].value") %>'><%# DataBinder.Eval(Container.DataItem, "[info_title].value") %></a> </ItemTemplate></asp:Repeater>
<h1><PC:TextControl ID="info_title" runat="server" /></h1>
<PC:TextValue ControlField="info_date" runat="server" />
<PC:ImageControl ID="image1" runat="server" />
<PC:TextControl ID="text1" runat="server" />
<PC:FolderControl ControlName="folder" runat="server" />
<PC:Lobby FolderId='<%# Context.Items["info_type"] %>' runat="server"><RowTemplate><a href='<%# Container["Xlink"] %>'><%# Container["info_title"] %></a><br></RowTemplate></PC:Lobby>
<PC:CounterControl runat="server" />
</body>
</html>
