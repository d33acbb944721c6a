<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.info_editor" %>
<html><body></body></html>
