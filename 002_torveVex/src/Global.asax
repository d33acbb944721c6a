<%@ Application Inherits="torveVex.Global" Language="C#" %>
