<%@ WebHandler Language="C#" Class="Renmenex.DocumentManagement.Public.ReverseProxy" %>
