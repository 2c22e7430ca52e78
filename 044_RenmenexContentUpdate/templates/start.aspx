<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%-- The public site's start page template (page "index" of the seed's web): the page's navigation, its
     container "content" (field, image, link, list) and its placeholder "main" of parts. --%>
<!DOCTYPE html>
<html>
<head><title>Start</title><%= MyCUPage.DragNDropScript %>
<script type="text/javascript">
// An image with Popup (CUImage): its enlarged picture in the layer PopDiv, which a click closes.
function showImgPupUp(id, src) { var div = document.getElementById(id); div.innerHTML = '<img src="' + src + '" alt="" />'; div.style.display = 'block'; }
</script>
</head>
<body>
<form id="form1" runat="server">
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
  <div id="PopDiv" style="display:none" onclick="this.style.display='none'"></div>
</form>
<%-- outside the page's form: a form part (templates/form.ascx) writes its own --%>
<cu:CUPlaceholder ID="main" runat="server" />
</body>
</html>
