<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.find_image" %>
