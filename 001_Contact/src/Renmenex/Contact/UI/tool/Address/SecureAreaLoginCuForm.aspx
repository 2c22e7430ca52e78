<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.SecureAreaLoginCuForm" %>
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
        <asp:GridView ID="grdSecureLogin" runat="server" AutoGenerateColumns="false" OnRowDataBound="grdSecureLogin_ItemDataBound" OnRowCommand="grdSecureLogin_RowCommand">
            <Columns>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkContactId" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("ContactId") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkFormId" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("FormId") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkLastLoginFail" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("LastLoginFail") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkTotalLoginFail" runat="server" /></HeaderTemplate><ItemTemplate><%# Eval("TotalLoginFail") %></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><HeaderTemplate><asp:LinkButton ID="lnkDisable" runat="server" /></HeaderTemplate><ItemTemplate><asp:Label ID="lblDisable" runat="server" /></ItemTemplate></asp:TemplateField>
                <asp:TemplateField><ItemTemplate><asp:Button ID="EditButton" runat="server" CommandName="EditRow" CommandArgument='<%# Eval("ContactLoginFormId") %>' Text="Bearbeiten" /></ItemTemplate></asp:TemplateField>
            </Columns>
        </asp:GridView>
        <span id="spnComparePassword" runat="server" visible="false">Die Passwörter stimmen nicht überein.</span>
        <h2 id="SecureEditTitle" runat="server"></h2>
        <asp:HiddenField ID="hfContactLoginFormId" runat="server" Value="-1" />
        <div><asp:Label ID="lblContactId" runat="server" /> <asp:TextBox ID="txtContactId" runat="server" ReadOnly="true" /></div>
        <div><asp:Label ID="lblFormId" runat="server" /> <asp:TextBox ID="txtFormId" runat="server" ReadOnly="true" /></div>
        <div><asp:Label ID="lblLastLoginFail" runat="server" /> <asp:TextBox ID="txtLastLoginFail" runat="server" ReadOnly="true" /></div>
        <div><asp:Label ID="lblTotalLoginFail" runat="server" /> <asp:TextBox ID="txtTotalLoginFail" runat="server" ReadOnly="true" /></div>
        <div><asp:Label ID="lblPassword" runat="server" /> <asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></div>
        <div><asp:Label ID="lblConfirmPassword" runat="server" /> <asp:TextBox ID="txtConfirmPassword" runat="server" TextMode="Password" /></div>
        <div><asp:Label ID="lblLoginDisable" runat="server" /> <asp:CheckBox ID="chkDisable" runat="server" /></div>
        <asp:Button ID="btnSave" runat="server" Text="Speichern" OnClick="btnSave_Click" />
        <asp:Button ID="btnCancel" runat="server" Text="Abbrechen" OnClick="btnCancel_Click" />
    </form>
</body>
</html>
