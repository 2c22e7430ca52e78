<%@ WebHandler Language="C#" Class="Renmenex.DocumentManagement.Public.PublicGetFile" %>
