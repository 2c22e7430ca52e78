<%@ WebHandler Language="C#" Class="Renmenex.ContentUpdate.UI.GetFile" %>
