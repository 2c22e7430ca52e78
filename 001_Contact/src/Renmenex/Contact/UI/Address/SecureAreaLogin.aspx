<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.SecureAreaLogin" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<%@ Register TagPrefix="uc" TagName="AddressInfo" Src="infocontrols/activityaddressinfo.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>Login</title><script type="text/javascript" src="../js/cu.js"></script></head>
<body>
    <form id="FormSecureAreaLogin" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="TabBar1" runat="server" />
        <uc:AddressInfo ID="AddrInfo" runat="server" />
        <asp:Button ID="btnAddNew" runat="server" OnClick="btnAddNew_Click" CausesValidation="false" />
        <asp:GridView ID="grdSecureLogin" runat="server" AutoGenerateColumns="false" OnRowDataBound="grdSecureLogin_ItemDataBound" OnRowCommand="grdSecureLogin_RowCommand">
            <Columns>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkID" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("CONT_Data_ContactLogin_id") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkForm" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("FormName") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkUserName" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("Username") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkStatus" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("ActiveState") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkDisable" runat="server" /></HeaderTemplate><ItemTemplate><asp:Label ID="lblDisable" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Button ID="EditButton" runat="server" CommandName="EditRow" CommandArgument='<%# Eval("CONT_Data_ContactLogin_id") %>' Text="Bearbeiten" CausesValidation="false" />
                    <asp:Button ID="DeleteButton" runat="server" CommandName="DeleteRow" CommandArgument='<%# Eval("CONT_Data_ContactLogin_id") %>' Text="Löschen" CausesValidation="false" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <h2 id="SecureEditTitle" runat="server"></h2>
        <asp:HiddenField ID="hfSecureId" runat="server" Value="-1" />
        <asp:HiddenField ID="hfPasswordDefault" runat="server" />
        <div><asp:Label ID="lblForm" runat="server" /> <asp:DropDownList ID="ddlForm" runat="server" /></div>
        <div><asp:Label ID="lblUserName" runat="server" /> <asp:TextBox ID="txtUserName" runat="server" /></div>
        <div><asp:Label ID="lblPassword" runat="server" /> <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></div>
        <div><asp:Label ID="lblConfirmPassword" runat="server" /> <asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" />
            <asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtConfirmPassword" ControlToCompare="txtPassword" EnableClientScript="false" /></div>
        <div><asp:Label ID="lblAlternativPassword" runat="server" /> <asp:TextBox ID="txtAlternativPassword" runat="server" /></div>
        <div><asp:Label ID="lblStatus" runat="server" /> <asp:DropDownList ID="ddlStatus" runat="server" /></div>
        <div><asp:Label ID="lblLoginDisable" runat="server" /> <asp:CheckBox ID="chkDisable" runat="server" /></div>
        <asp:Button ID="btnSave" runat="server" OnClick="btnSave_Click" />
        <asp:Button ID="btnCancel" runat="server" OnClick="btnCancel_Click" CausesValidation="false" />
        <asp:Button ID="btnDelete" runat="server" OnClick="btnDelete_Click" CausesValidation="false" />
        <asp:Panel ID="Question" runat="server">
            <asp:HiddenField ID="hfDeleteId" runat="server" Value="-1" />
            <h3 id="DeleteTitleLabel" runat="server"></h3>
            <asp:ImageButton ID="DeleteCloseImageButton" runat="server" CausesValidation="false" />
            <p id="lblDeleteQuestion" runat="server"></p>
            <asp:Button ID="butYesDelete" runat="server" Text="Ja" OnClick="butYesDelete_Click" CausesValidation="false" />
            <asp:Button ID="butNoDelete" runat="server" Text="Nein" OnClick="butNoDelete_Click" CausesValidation="false" />
        </asp:Panel>
    </form>
</body>
</html>
