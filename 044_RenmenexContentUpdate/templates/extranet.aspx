<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%@ Register TagPrefix="login" TagName="LoginForm" Src="~/Renmenex/ContentUpdate/UI/LoginForm.ascx" %>
<%-- The extranet page template (page "extranet" of the seed's web): 009's secure-pages login, with its own form. --%>
<!DOCTYPE html>
<html>
<head><title>Extranet</title></head>
<body>
  <login:LoginForm ID="LoginForm" runat="server" />
</body>
</html>
