<%@ WebHandler Class="Renmenex.ContentUpdate.UI.DoSelectionIndividualContent" %>
