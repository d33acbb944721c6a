<%@ WebService Language="C#" Class="torveVex.GetData" %>
