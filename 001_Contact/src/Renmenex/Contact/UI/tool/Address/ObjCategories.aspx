<%@ Page Language="C#" AutoEventWireup="true" EnableEventValidation="false" Inherits="Renmenex.Contact.UI.tool.Address.ObjCategories" %>
<%@ Register TagPrefix="uc" TagName="NewsletterCategories" Src="~/tool/address/controls/NewsletterCategories.ascx" %>
<%@ Register TagPrefix="uc" TagName="NewsletterDefinitionSelection" Src="~/tool/address/controls/NewsletterDefinitionSelection.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Kategorien</title><span id="cssNewsletter" runat="server"></span></head>
<body>
    <form id="form1" runat="server">
        <div id="newsletterCategoryHeader" runat="server" visible="false"><h2><asp:Literal ID="ltNewsletterCategory" runat="server" /></h2></div>
        <div id="recipientNumbers" runat="server"><asp:Literal ID="ltNumOfRecipients" runat="server" /></div>
        <div id="dimensionRelation" runat="server" visible="false">
            <asp:Literal ID="dimensionRelationLabel" runat="server" />
            <asp:RadioButton ID="rbDimensionOr" runat="server" GroupName="DimensionRelation" />
            <asp:RadioButton ID="rbDimensionAnd" runat="server" GroupName="DimensionRelation" />
            <asp:CheckBox ID="cbDimensionRelation" runat="server" />
        </div>
        <asp:Button ID="btnAddNewCategories" runat="server" OnClick="btnAddNewCategories_Click" />
        <uc:NewsletterCategories ID="Categories1" runat="server" />
        <uc:NewsletterDefinitionSelection ID="newsletterDefinition" runat="server" />
        <div id="divSendOption" runat="server">
            <h3 id="hedSendOption" runat="server"></h3>
            <asp:CheckBox ID="chkNotSendWithoutIndContent" runat="server" /> <span id="lblNotSendWithoutIndContent" runat="server"></span>
        </div>
        <asp:Button ID="SaveButton" runat="server" /> <asp:Button ID="CloseButton" runat="server" OnClientClick="window.close(); return false;" />
    </form>
</body>
</html>
