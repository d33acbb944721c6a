<%@ Page Language="C#" Inherits="torveVex.SiteList" %>
<%@ Register TagPrefix="PC" Namespace="torveVex.pageControls" Assembly="torveVex" %>
<html>
<head><PC:meta title='<%# Context.Items["info_title"] %>' runat="server" /></head>
<body>
<PC:ItemList ID="myList" Query="select * from drarario_km_sites" runat="server"><ItemTemplate><a href='LinksDirectory/0/<%# DataBinder.Eval(Container.DataItem, "[site_id].value") %>/<%# Context.Items["info_id"] %>.aspx'><%# DataBinder.Eval(Container.DataItem, "[domainName].value") %></a><br></ItemTemplate></PC:ItemList>
<PC:ItemList ID="UrlList" runat="server"><ItemTemplate><a href='../../PageContent/<%# DataBinder.Eval(Container.DataItem, "[serial].value") %>/<%# DataBinder.Eval(Container.DataItem, "[site_id].value") %>/<%# Context.Items["info_id"] %>.aspx'><%# DataBinder.Eval(Container.DataItem, "[url].value") %></a><br></ItemTemplate></PC:ItemList>
<PC:ItemList ID="PageList" runat="server"><ItemTemplate><%# DataBinder.Eval(Container.DataItem, "[content].value") %></ItemTemplate></PC:ItemList>
</body>
</html>
