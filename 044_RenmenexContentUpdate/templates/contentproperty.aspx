<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%@ Register TagPrefix="cp" TagName="Properties" Src="contentproperty.ascx" %>
<%-- A content page's template (the news pages of the seed's list "news"): its saved content properties through 011's controls. --%>
<!DOCTYPE html>
<html>
<head><title>Content</title></head>
<body>
<form id="form1" runat="server">
  <cp:Properties ID="properties" runat="server" />
</form>
</body>
</html>
