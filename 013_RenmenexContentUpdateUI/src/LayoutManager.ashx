<%@ WebHandler Class="Renmenex.ContentUpdate.UI.LayoutManager" %>
