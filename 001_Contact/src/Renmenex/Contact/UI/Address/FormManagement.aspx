<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.FormManagement" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Login-Formulare</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <asp:Button ID="btnAddNew" runat="server" OnClick="btnAddNew_Click" />
        <asp:GridView ID="grdForm" runat="server" AutoGenerateColumns="false" OnRowDataBound="grdForm_RowDataBound" OnRowCommand="grdForm_RowCommand">
            <Columns>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("form_data_formdefinition_id") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkForm" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("FormName") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassLengthInt" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("password_length_int") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassLengthMax" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("password_length_max") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassHisCheck" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("password_history_check") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassExprire" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("password_expire") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassIncludeCharacter" runat="server" /></HeaderTemplate><ItemTemplate><asp:Label ID="lblPassIncludeCharacter" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassIncludeNumber" runat="server" /></HeaderTemplate><ItemTemplate><asp:Label ID="lblPassIncludeNumber" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassIncludeSpecCharacter" runat="server" /></HeaderTemplate><ItemTemplate><asp:Label ID="lblPassIncludeSpecCharacter" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassIncludeUpLow" runat="server" /></HeaderTemplate><ItemTemplate><asp:Label ID="lblPassIncludeUpLow" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassFailedTry" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("password_failed_try") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkPassExpireNotify" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("password_expire_notify") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkDataForm" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("fk_form_data_Form_id") %></ItemTemplate></asp:TemplateField>
        <asp:TemplateField><ItemTemplate><asp:Button ID="EditButton" runat="server" CommandName="EditRow" CommandArgument='<%# Eval("form_data_formdefinition_id") %>' Text="Bearbeiten" />
            <asp:Button ID="DeleteButton" runat="server" CommandName="DeleteRow" CommandArgument='<%# Eval("form_data_formdefinition_id") %>' Text="Löschen" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <h2 id="FormManagementEditTitle" runat="server"></h2>
        <asp:HiddenField ID="hfFormId" runat="server" Value="-1" />
            <div><asp:Label ID="lblFormName" runat="server" AssociatedControlID="txtFormName" /> <asp:TextBox ID="txtFormName" runat="server" /></div>
            <div><asp:Label ID="lblDataForm" runat="server" AssociatedControlID="txtDataForm" /> <asp:TextBox ID="txtDataForm" runat="server" /></div>
            <div><asp:Label ID="lblPasswordLengthInt" runat="server" AssociatedControlID="txtPasswordLengthInt" /> <asp:TextBox ID="txtPasswordLengthInt" runat="server" /></div>
            <div><asp:Label ID="lblPasswordLengthMax" runat="server" AssociatedControlID="txtPasswordLengthMax" /> <asp:TextBox ID="txtPasswordLengthMax" runat="server" /></div>
            <div><asp:Label ID="lblPasswordHisCheck" runat="server" AssociatedControlID="txtPasswordHisCheck" /> <asp:TextBox ID="txtPasswordHisCheck" runat="server" /></div>
            <div><asp:Label ID="lblPasswordExprire" runat="server" AssociatedControlID="txtPasswordExprire" /> <asp:TextBox ID="txtPasswordExprire" runat="server" /></div>
            <div><asp:Label ID="lblPasswordIncludeCharacter" runat="server" AssociatedControlID="chkPasswordIncludeCharacter" /> <asp:CheckBox ID="chkPasswordIncludeCharacter" runat="server" /></div>
            <div><asp:Label ID="lblPasswordIncludeNumber" runat="server" AssociatedControlID="chkPasswordIncludeNumber" /> <asp:CheckBox ID="chkPasswordIncludeNumber" runat="server" /></div>
            <div><asp:Label ID="lblPasswordIncludeSpecCharacter" runat="server" AssociatedControlID="chkPasswordIncludeSpecCharacter" /> <asp:CheckBox ID="chkPasswordIncludeSpecCharacter" runat="server" /></div>
            <div><asp:Label ID="lblPassIncludeUpLow" runat="server" AssociatedControlID="chkPassIncludeUpLow" /> <asp:CheckBox ID="chkPassIncludeUpLow" runat="server" /></div>
            <div><asp:Label ID="lblPasswordFailedTry" runat="server" AssociatedControlID="txtPasswordFailedTry" /> <asp:TextBox ID="txtPasswordFailedTry" runat="server" /></div>
            <div><asp:Label ID="lblPassExpireNotify" runat="server" AssociatedControlID="txtPassExpireNotify" /> <asp:TextBox ID="txtPassExpireNotify" runat="server" /></div>
            <div><asp:Label ID="lblMesgError" runat="server" /> <textarea id="txtMesgError" runat="server"></textarea></div>
            <div><asp:Label ID="lblMesgAccountLock" runat="server" /> <textarea id="txtMesgAccountLock" runat="server"></textarea></div>
            <div><asp:Label ID="lblMesgPasswordExpire" runat="server" /> <textarea id="txtMesgPasswordExpire" runat="server"></textarea></div>
        <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
        <asp:Button ID="btnCancel" runat="server" OnClick="btnCancel_Click" />
        <asp:Button ID="btnDelete" runat="server" OnClick="btnDelete_Click" />
        <asp:Panel ID="Question" runat="server">
            <asp:HiddenField ID="hfDeleteId" runat="server" Value="-1" />
            <h3 id="DeleteTitleLabel" runat="server"></h3>
            <asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
            <p id="lblDeleteQuestion" runat="server"></p>
            <asp:Button ID="butYesDelete" runat="server" Text="Ja" OnClick="butYesDelete_Click" />
            <asp:Button ID="butNoDelete" runat="server" Text="Nein" OnClick="butNoDelete_Click" />
        </asp:Panel>
    </form>
</body>
</html>
