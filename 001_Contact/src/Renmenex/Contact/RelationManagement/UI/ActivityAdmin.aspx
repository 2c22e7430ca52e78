<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.RelationManagement.UI.ActivityAdmin" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="ActivitytypeAdmin" Src="controls/ActivitytypeAdmin.ascx" %>
<%@ Register TagPrefix="uc" TagName="ProjecttypeAdmin" Src="controls/ProjecttypeAdmin.ascx" %>
<%@ Register TagPrefix="uc" TagName="OffertstatusAdmin" Src="controls/OffertstatusAdmin.ascx" %>
<%@ Register TagPrefix="uc" TagName="ExpensesLabelAdmin" Src="controls/ExpensesLabelAdmin.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Aktivitäten</title></head>
<body>
    <form id="activitiyAdmin" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <uc:ActivitytypeAdmin ID="ActivitytypeAdmin1" runat="server" />
        <uc:ProjecttypeAdmin ID="ProjecttypeAdmin1" runat="server" />
        <uc:OffertstatusAdmin ID="ActivitystatusAdmin1" runat="server" />
        <uc:ExpensesLabelAdmin ID="ExpensesLabelAdmin1" runat="server" />
    </form>
</body>
</html>
