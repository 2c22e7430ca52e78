<%@ Page AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.CUPage" %>
<%@ Register TagPrefix="login" TagName="LoginNet" Src="~/Renmenex/CUFrontendLogin/controls/Login_Net.ascx" %>
<%-- The page template of 009's small login box (page "loginbox" of the seed's web), which holds its own form. --%>
<!DOCTYPE html>
<html>
<head><title>Login</title></head>
<body>
  <login:LoginNet ID="LoginNet" runat="server" />
</body>
</html>
