<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%-- A page template for arranging parts (page "library" of the seed's web, ?arrange=true): its placeholder "main" and
     044's page and part libraries with their trash, which drag and drop into it. --%>
<!DOCTYPE html>
<html>
<head><title>Library</title><%= MyCUPage.DragNDropScript %>
<%-- jQuery and jQuery UI, which the scripts of a form part in the placeholder use (as start.aspx) --%>
<script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
<script type="text/javascript" src="/javascript/jquery-ui/jquery-ui.min.js"></script>
<link rel="stylesheet" type="text/css" href="/javascript/jquery-ui/themes/base/all.css" />
</head>
<body>
  <cu:CUPlaceholder ID="main" runat="server" />
  <cu:CULibrary ID="PageLibrary" runat="server" TrashCaption="Papierkorb" />
  <cu:CUContainerLibrary ID="PartLibrary" runat="server" TrashCaption="Papierkorb" />
</body>
</html>
