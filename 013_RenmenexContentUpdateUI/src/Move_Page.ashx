<%@ WebHandler Class="Renmenex.ContentUpdate.UI.MovePage" %>
