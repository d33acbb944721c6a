<%@ Page Language="C#" Inherits="torveVex.DefaultRedirect" %>
