<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.send2" %>
