<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.menu_array" ContentType="text/javascript" %>
function E(id){return document.getElementById(id);}
function show_item(t){var b=E('item_'+t),i=E('EXPbtn_'+t),o=b.style.display=='none';b.style.display=o?'':'none';i.src=i.src.replace(o?'FolderPlus':'FolderMinus',o?'FolderMinus':'FolderPlus');}
function setCurrent(id,t){top.document.getElementById('current_info_id').value=id;top.document.getElementById('current_info_type').value=t;}
function menuClick(t,n){setCurrent('',t);top.F('props').location='properties_iframe_type.aspx?info_type='+t;}
function fileClick(l,id,t,n){setCurrent(id,t);}
function selectPage(l,id,n){setCurrent(id,l.split('/')[2]);top.openWork('<%# Application["approot"] %>/<%# Application["FolderSeperator"] %>'+l);LoadProperties();}
function LoadProperties(){top.F('props').location='properties_iframe.aspx?info_id='+top.document.getElementById('current_info_id').value;}
function GetItemInTree(){var t=top.document.getElementById('current_info_type').value;if(E('item_'+t)&&E('item_'+t).style.display=='none')show_item(t);}
