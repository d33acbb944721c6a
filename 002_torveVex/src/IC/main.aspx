<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.main" %>
<%# Request.QueryString["site_id"] == null ? null : changeSite(Request.QueryString["site_id"]) %>
<html>
<head><title>IDE</title>
<script type="text/javascript">
function F(n,w){w=w||window;for(var i=0;i<w.frames.length;i++){var f=w.frames[i];if(f.name==n)return f;f=F(n,f);if(f)return f;}return null;}
var msg={};
function LeaveMessage(f,c){msg[f]=(msg[f]||'')+c;}
function RunMessage(f){var w=F(f),c=msg[f];msg[f]='';if(w&&c)w.setTimeout(c,0);}
function reloadTree(){F('items').location.reload();}
var addTreePage=reloadTree,addTreeNode=reloadTree,updateTreeNode=reloadTree;
function cur(){return document.getElementById('current_info_type').value;}
function openWork(u){F('work').location=u;}
function newPage(){F('props').location='properties_iframe.aspx?info_type='+cur();}
function newFolder(){F('props').location='properties_iframe_type.aspx?parent_id='+cur();}
// The page in the work frame calls the functions below from its own events, so their addresses start from this folder.
var IC=location.pathname.replace(/[^\/]*$/,'');
function joinPage(w){w.init=init;w.initImage=initImage;w.initFolder=initFolder;}
function withProperties(id,f,n){var p=F('properties'),e=p&&p.document.readyState=='complete'&&p.document.getElementsByName('info_id')[0];
if(e&&e.value==id)f(p);else{if(!n)F('props').location=IC+'properties_iframe.aspx?info_id='+id;if((n||0)<40)setTimeout(function(){withProperties(id,f,(n||0)+1);},250);}}
function handle_list(n,id){var s=F('work').document.getElementById(n+'@'+id);if(!s||s.contentEditable!='true')return;s.contentEditable='false';var t=s.innerHTML.replace(/^ /,'');
withProperties(id,function(p){var e=p.document.getElementsByName(n+'_SRC_'+id)[0]||p.document.getElementsByName(n)[0];if(e)e.value=t;});}
function init(id,n){F('props').location=IC+'properties_iframe.aspx?info_id='+id+'&controlname='+n;}
function initImage(id,n,src){withProperties(id,function(p){setTimeout(function(){p.getFromImageBank(n);},0);});}
function initFolder(id,t,n){F('props').location=IC+'properties_iframe_type.aspx?info_type='+t;}
</script>
</head>
<body>
<form id="mainForm" runat="server">
<asp:DropDownList ID="lstSites" runat="server" DataSource='<%# new torveVex.MJIDE.MJapp().SiteList() %>' DataTextField="Text" DataValueField="Value" SelectedValue='<%# Session["site_id"] %>' onchange="location='main.aspx?site_id='+this.value" />
<input type="hidden" id="current_info_id" name="current_info_id" />
<input type="hidden" id="current_info_type" name="current_info_type" />
</form>
<iframe name="title" src="Title1.aspx" width="100%" height="40"></iframe>
<iframe name="menu" src="menuIC.aspx" width="100%" height="40"></iframe>
<iframe name="content" src='content_frame_<%# Context.Items["GuiDirection"] %>.aspx' width="100%" height="600"></iframe>
</body>
</html>
