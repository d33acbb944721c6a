<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.menu_array4" ContentType="text/javascript" %>
function setFrameHeight(e){if(window.frameElement)window.frameElement.height=e.offsetTop+40;}
function PopField(n){var e=document.getElementsByName(n)[0];if(e)e.focus();}
function getFromImageBank(n){window.open('imageBankDialog.aspx?field='+n,'imageBank');}
function getLink(n){window.open('hyperlink.aspx?field='+n+'&txt='+encodeURIComponent(document.getElementsByName(n)[0].value),'hyperlink');}
