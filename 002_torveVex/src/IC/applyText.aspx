<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.applyText" %>
