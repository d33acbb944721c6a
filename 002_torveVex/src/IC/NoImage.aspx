<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.NoImage" %>
<html><body><p>No image by that name.</p></body></html>
