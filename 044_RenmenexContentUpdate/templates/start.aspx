<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%-- The public site's start page template (page "index" of the seed's web): the page's navigation, its
     container "content" (field, image, link, list) and its placeholder "main" of parts. --%>
<!DOCTYPE html>
<html>
<head><title>Start</title><%= MyCUPage.DragNDropScript %>
<%-- jQuery and jQuery UI (Debian's, served at /javascript/), which the scripts of a form part in the placeholder use (044
     CUForm with 005's Form: its checks and date pickers, Question: its captcha); the part's form is no server form's child --%>
<script type="text/javascript" src="/javascript/jquery/jquery.min.js"></script>
<script type="text/javascript" src="/javascript/jquery-ui/jquery-ui.min.js"></script>
<link rel="stylesheet" type="text/css" href="/javascript/jquery-ui/themes/base/all.css" />
<script type="text/javascript">
// An image with Popup (CUImage): its enlarged picture in the layer PopDiv, which a click closes.
function showImgPupUp(id, src) { var div = document.getElementById(id); div.innerHTML = '<img src="' + src + '" alt="" />'; div.style.display = 'block'; }
</script>
</head>
<body>
  <ul class="navigation">
    <cu:CUNavigation ID="Navigation" runat="server" RootObjectId="2">
      <ItemTemplate><li><cu:CUPageLink runat="server" Name="navi" /></li></ItemTemplate>
    </cu:CUNavigation>
  </ul>
  <cu:CUContainer ID="content" runat="server" Name="content">
    <h1><cu:CUField runat="server" Name="title" /></h1>
    <cu:CUImage runat="server" Name="logo" Popup="true" />
    <cu:CULink runat="server" Name="partner" />
    <ul class="news">
      <cu:CUObjectSet runat="server" Name="news">
        <ItemTemplate><li><cu:CUField runat="server" Name="headline" /></li></ItemTemplate>
      </cu:CUObjectSet>
    </ul>
  </cu:CUContainer>
  <cu:CUPlaceholder ID="main" runat="server" />
  <div id="PopDiv" style="display:none" onclick="this.style.display='none'"></div>
</body>
</html>
