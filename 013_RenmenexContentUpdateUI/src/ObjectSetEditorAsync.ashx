<%@ WebHandler Class="Renmenex.ContentUpdate.UI.ObjectSetEditorAsync" %>
