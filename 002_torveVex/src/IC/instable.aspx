<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.instable" %>
<html><body></body></html>
