<%@ WebService Language="C#" Class="torveVex.upload" %>
