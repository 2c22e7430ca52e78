<%@ WebHandler Class="Renmenex.ContentUpdate.UI.BlogDeleteAccess" %>
