<%@ Page Language="C#" AutoEventWireup="false" Inherits="torveVex.upload_preview" %>
