<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.menu_array3" ContentType="text/javascript" %>
function hideMenu(){}
function unlockControl(id){var p=id.split('@'),s=document.getElementById(p[0]+'_SRC_'+p[1]);if(s)s.style.display='';}
