<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CULandingPage" %>
<%-- The landing page of a newsletter link: logs the click (di delivery, ci contact, ph object). --%>
<!DOCTYPE html>
<html>
<head><title>Landing</title></head>
<body>
<form id="form1" runat="server">
  <cu:CUContainer ID="content" runat="server" Name="content">
    <h1><cu:CUField runat="server" Name="title" /></h1>
  </cu:CUContainer>
</form>
</body>
</html>
