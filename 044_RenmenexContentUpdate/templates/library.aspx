<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%-- A page template for arranging parts (page "library" of the seed's web, ?arrange=true): its placeholder "main" and
     044's page and part libraries with their trash, which drag and drop into it. --%>
<!DOCTYPE html>
<html>
<head><title>Library</title><%= MyCUPage.DragNDropScript %></head>
<body>
<form id="form1" runat="server">
  <cu:CUPlaceholder ID="main" runat="server" />
  <cu:CULibrary ID="PageLibrary" runat="server" TrashCaption="Papierkorb" />
  <cu:CUContainerLibrary ID="PartLibrary" runat="server" TrashCaption="Papierkorb" />
</form>
</body>
</html>
