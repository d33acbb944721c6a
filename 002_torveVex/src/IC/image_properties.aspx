<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.image_properties" %>
<html><body></body></html>
