<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.ContactOverview" %>
<%@ Register TagPrefix="uc" TagName="ContactOverviewControl" Src="controls/ContactOverviewControl.ascx" %>
<%@ Register TagPrefix="uc" TagName="ContactCategories" Src="controls/ContactCategories.ascx" %>
<%@ Register TagPrefix="uc" TagName="NewsletterOverview" Src="controls/NewsletterOverview.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ContactOverview</title><script type="text/javascript" src="../js/cu.js"></script></head>
<body>
    <form id="form1" runat="server">
        <div id="divLanguageContainer" runat="server" visible="false"><asp:Literal ID="litLanguageList" runat="server" /></div>
        <asp:Image ID="imgLogo" runat="server" />
        <h1 id="lblHeaderText" runat="server"></h1>
        <div id="lblHeaderDesciption" runat="server"></div>
        <div id="divContactOverview" runat="server">
            <uc:ContactOverviewControl ID="ctrlOverview" runat="server" />
            <div id="divCategories" runat="server"><uc:ContactCategories ID="ucContactCategories" runat="server" /></div>
            <div id="divNewsletterOverview" runat="server"><uc:NewsletterOverview ID="NewsletterOverview1" runat="server" /></div>
        </div>
    </form>
</body>
</html>
