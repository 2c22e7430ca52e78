<%@ Page Language="C#" AutoEventWireup="false" Inherits="Renmenex.ContentUpdate.UI.EditCUContact" %>
<%@ Register TagPrefix="cu" Namespace="Renmenex.ContentUpdate.UI.EditorControls" Assembly="RenmenexContentUpdateUIEditorCon" %>
<html>
<head id="Head1" runat="server"><title></title></head>
<body>
<form id="form1" runat="server">
    <h1 id="TitleLabel" runat="server"></h1>
    <cu:TabBar ID="MaskTabbar1" runat="server" />
    <asp:ValidationSummary ID="ValidationSummary1" runat="server" EnableClientScript="false" />
    <asp:Label ID="lblMessage" runat="server" />
    <asp:HiddenField ID="HFSelectedMaskLanguage" runat="server" />
    <asp:Panel ID="pnlPerson" runat="server">
        <h2 id="h2InfoLabel" runat="server"></h2>
        <asp:Literal ID="lblContactID" runat="server" /> <asp:Label ID="txtContactID" runat="server" /><br />
        <asp:Literal ID="lblFirstName" runat="server" /> <asp:Label ID="txtFirstName" runat="server" /><br />
        <asp:Literal ID="lblLastName" runat="server" /> <asp:Label ID="txtLastName" runat="server" /><br />
        <asp:Literal ID="lblEmail" runat="server" /> <asp:Label ID="txtEmail" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlUserData" runat="server">
        <h2 id="h2UserDataLabel" runat="server"></h2>
        <asp:Literal ID="lblActive" runat="server" /> <asp:CheckBox ID="chkActive" runat="server" /><br />
        <asp:Literal ID="lblUsername" runat="server" /> <asp:TextBox ID="txtUsrname" runat="server" />
        <asp:RequiredFieldValidator ID="rfvUsername" runat="server" ControlToValidate="txtUsrname" EnableClientScript="false" Text="*" />
        <asp:CustomValidator ID="custUsername" runat="server" ControlToValidate="txtUsrname" OnServerValidate="custUsername_Validate" EnableClientScript="false" Text="*" /><br />
        <asp:Literal ID="lblPassword" runat="server" /> <input type="password" id="txtPassW" runat="server" /><br />
        <asp:Literal ID="lblConfirmPassword" runat="server" /> <input type="password" id="txtConfirmPassword" runat="server" />
        <asp:CustomValidator ID="custConfirmPassword" runat="server" OnServerValidate="custComparePassword_Validate" EnableClientScript="false" Text="*" /><br />
        <asp:Literal ID="lblUILanguage" runat="server" /> <asp:DropDownList ID="drpUILanguage" runat="server" /><br />
        <asp:Literal ID="lblContentLanguage" runat="server" /> <asp:DropDownList ID="drpContentLanguage" runat="server" />
    </asp:Panel>
    <asp:Panel ID="pnlAccessRight" runat="server">
        <h2 id="h2AccessRightLabel" runat="server"></h2>
        <asp:Literal ID="lblRole" runat="server" /> <asp:DropDownList ID="drpRole" runat="server" /><br />
        <asp:Literal ID="lblGroup" runat="server" />
        <asp:Repeater ID="repGroup" runat="server" OnItemDataBound="repGroup_ItemDataBound">
            <ItemTemplate><div><input type="checkbox" id="chkGroup" runat="server" /> <asp:Literal ID="lblGrpName" runat="server" /></div></ItemTemplate>
        </asp:Repeater>
    </asp:Panel>
    <asp:Panel ID="pnlPermission" runat="server">
        <h2 id="h2Permission" runat="server"></h2>
        <asp:Repeater ID="repPermission" runat="server" OnItemDataBound="repPermission_ItemDataBound">
            <ItemTemplate><div><input type="checkbox" id="chkPermission" runat="server" /> <asp:DropDownList ID="dropDownPermission" runat="server" Visible="false" /> <asp:Literal ID="lblPermission" runat="server" /></div></ItemTemplate>
        </asp:Repeater>
    </asp:Panel>
    <asp:Button ID="btnUpdate" runat="server" OnClick="btnUpdate_Click" /> <asp:Button ID="btnCancel" runat="server" OnClick="btnCancel_Click" CausesValidation="false" />
    <asp:SqlDataSource ID="SqlDataSourceDeleteRightsAndLabels" runat="server" />
    <asp:SqlDataSource ID="SqlDataSourceDeleteNewsletterRightsAndLabels" runat="server" />
</form>
</body>
</html>
