<%@ Page Language="C#" AutoEventWireup="true" Inherits="CULogin._Default" %>
<%@ Register TagPrefix="cu" TagName="CULogin" Src="~/Renmenex/ContentUpdate/UI/CULogin.ascx" %>
<!DOCTYPE html>
<html>
<head><title>Login</title></head>
<body>
    <form id="form1" runat="server">
        <cu:CULogin ID="culogin" runat="server" />
    </form>
</body>
</html>
