<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.menu_array1" ContentType="text/javascript" %>
