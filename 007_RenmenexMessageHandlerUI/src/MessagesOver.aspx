<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.MessageHandler.UI.MessagesOver" %>
<%@ Register TagPrefix="uc" TagName="MessageOverview" Src="Controls/MessageOverview.ascx" %>
<html>
<head runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <table><tr><td id="Tab1" runat="server"></td></tr></table>
    <uc:MessageOverview ID="MessageOverview1" runat="server" />
    <div id="ContainerInfoPanel" runat="server"></div>
</form>
</body>
</html>
