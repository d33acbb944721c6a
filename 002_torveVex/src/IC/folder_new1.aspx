<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.folder_new1" %>
<html><body></body></html>
