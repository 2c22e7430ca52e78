<%@ WebHandler Class="Renmenex.ContentUpdate.UI.DragNDrop" %>
