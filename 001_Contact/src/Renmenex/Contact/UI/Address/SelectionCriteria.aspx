<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.SelectionCriteria" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<%-- The dialog of one criterion that the newsletter's selection script opens (?values=the criterion's 22 fields): an
     address field, a category or topic, or a newsletter and its link, with the condition and value; saving hands the
     values back to the script (JavascriptCode). --%>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Kriterium</title>
<script type="text/javascript">
// the newsletter's selection (NewsletterDefinitionSelection's def) is in the window that opened the dialog; sid names its
// row; the save fills values (JavascriptCode)
var values = {};
var util = {
    getWin: function () { return window.opener || window.parent; },
    queryString: function (name) { var m = new RegExp('[?&]' + name + '=([^&]*)').exec(location.search); return m ? decodeURIComponent(m[1]) : null; }
};
var Base64 = { encode: function (s) { return btoa(unescape(encodeURIComponent(s))); } };
function Delete_Callback() { util.getWin().def.deleteSelection(util.queryString('sid')); window.close(); }
function Cancel_Callback() { window.close(); }
</script></head>
<body>
    <form id="form1" runat="server">
        <cu:TabBar ID="MaskTabbar1" runat="server" />
        <div id="divGroups" runat="server">
            <asp:Label ID="lblCriteriaType" runat="server" /> <asp:DropDownList ID="ddlCriteriaType" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlCriteriaType_SelectedIndexChanged" />
        <asp:Panel ID="pnlAddress" runat="server">
            <h3 id="divGroupTitleAddressBasicSelection" runat="server"></h3>
            <div><asp:Label ID="lblAddressField" runat="server" /> <asp:DropDownList ID="ddlAddressField" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlAddressField_SelectedIndexChanged" /></div>
            <h3 id="divGroupTitleAddressSelectionParameter" runat="server"></h3>
            <div><asp:Label ID="lblAddressCondition" runat="server" /> <asp:DropDownList ID="ddlAddressCondition" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlAddressCondition_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblAddressValue" runat="server" /> <asp:DropDownList ID="ddlAddressValue" runat="server" /> <asp:TextBox ID="txtAddressValue" runat="server" /></div>
        </asp:Panel>
        <asp:Panel ID="pnlCategory" runat="server">
            <h3 id="divGroupTitleCategoryBasicSelection" runat="server"></h3>
            <div><asp:Label ID="lblCategory" runat="server" /> <asp:DropDownList ID="ddlCategory" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlCategory_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblCatTopic" runat="server" /> <asp:DropDownList ID="ddlCatTopic" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlCatTopic_SelectedIndexChanged" /></div>
            <h3 id="divGroupTitleCategorySelectionParameter" runat="server"></h3>
            <div><asp:Label ID="lblCategoryField" runat="server" /> <asp:DropDownList ID="ddlCategoryField" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlCategoryField_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblCategoryCondition" runat="server" /> <asp:DropDownList ID="ddlCategoryCondition" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlCategoryCondition_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblCategoryValue" runat="server" /> <asp:DropDownList ID="ddlCategoryValue" runat="server" /> <asp:TextBox ID="txtCategoryValue" runat="server" /></div>
        </asp:Panel>
        <asp:Panel ID="pnlNewsletter" runat="server">
            <h3 id="divGroupTitleNewsletterBasicSelection" runat="server"></h3>
            <div><asp:Label ID="lblNewsletterOutbox" runat="server" /> <asp:DropDownList ID="ddlNewsletterOutbox" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlNewsletterOutbox_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblNewsletterTemplate" runat="server" /> <asp:DropDownList ID="ddlNewsletterTemplate" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlNewsletterTemplate_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblNewsletter" runat="server" /> <asp:DropDownList ID="ddlNewsletter" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlNewsletter_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblLink" runat="server" /> <asp:DropDownList ID="ddlLink" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlLink_SelectedIndexChanged" /></div>
            <h3 id="divGroupTitleNewsletterSelectionParameter" runat="server"></h3>
            <div><asp:Label ID="lblNewsletterField" runat="server" /> <asp:DropDownList ID="ddlNewsletterField" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlNewsletterField_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblNewsletterCondition" runat="server" /> <asp:DropDownList ID="ddlNewsletterCondition" runat="server" AutoPostBack="true" OnSelectedIndexChanged="ddlNewsletterCondition_SelectedIndexChanged" /></div>
            <div><asp:Label ID="lblNewsletterValue" runat="server" /> <asp:DropDownList ID="ddlNewsletterValue" runat="server" /> <asp:TextBox ID="txtNewsletterValue" runat="server" /></div>
        </asp:Panel>
        </div>
        <asp:RequiredFieldValidator ID="vldRequire" runat="server" ControlToValidate="txtAddressValue" Enabled="false" Display="Dynamic" /> <asp:RegularExpressionValidator ID="vldDate" runat="server" ControlToValidate="txtAddressValue" Enabled="false" Display="Dynamic" /> <asp:CompareValidator ID="vldInt" runat="server" ControlToValidate="txtAddressValue" Enabled="false" Display="Dynamic" Operator="DataTypeCheck" Type="Integer" /> <asp:RegularExpressionValidator ID="vldNumber" runat="server" ControlToValidate="txtAddressValue" Enabled="false" Display="Dynamic" /> <asp:RegularExpressionValidator ID="vldBit" runat="server" ControlToValidate="txtAddressValue" Enabled="false" Display="Dynamic" ValidationExpression="[01]" /> <asp:RegularExpressionValidator ID="vldBirthDay" runat="server" ControlToValidate="txtAddressValue" Enabled="false" Display="Dynamic" />
        <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" /> <input type="button" id="btnDelete" runat="server" /> <input type="button" id="btnCancel" runat="server" />
        <script type="text/javascript"><%= JavascriptCode %></script>
    </form>
</body>
</html>
