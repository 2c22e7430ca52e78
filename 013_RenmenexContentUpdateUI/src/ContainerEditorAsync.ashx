<%@ WebHandler Class="Renmenex.ContentUpdate.UI.ContainerEditorAsync" %>
