<%@ Page Language="C#" Inherits="autoUpdate.ftp" %>
