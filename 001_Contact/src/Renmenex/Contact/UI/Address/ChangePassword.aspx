<%@ Page Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.ChangePassword" %>
<%@ Register TagPrefix="uc" TagName="TabBar" Src="controls/TabBar.ascx" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server"><title>ChangePassword</title></head>
<body>
    <form id="form1" runat="server">
        <h1 id="TitleLabel" runat="server"></h1>
        <uc:TabBar ID="Tabbar" runat="server" />
        <asp:Label ID="lblMsgInfo" runat="server" />
        <asp:Panel ID="pnlChangeUsername" runat="server">
            <h2 id="ChangeUsernameLabel" runat="server"></h2>
            <asp:Literal ID="lblCurrentUsername" runat="server" /> <span id="spnCurrentUsername" runat="server"></span>
            <asp:Literal ID="lblNewUsername" runat="server" /> <input type="text" id="txtNewUsername" runat="server" />
            <asp:ImageButton ID="imbSaveUsername" runat="server" OnClick="imbSaveUsername_Click" />
        </asp:Panel>
        <asp:Panel ID="pnlChangePassword" runat="server">
            <h2 id="ChangePasswordLabel" runat="server"></h2>
            <asp:Literal ID="lblNewPassword" runat="server" /> <input type="password" id="txbNewPassword" runat="server" />
            <asp:Literal ID="lblConfirmNewPassword" runat="server" /> <input type="password" id="txbConfirmNewPassword" runat="server" />
            <asp:ImageButton ID="imbSavePassword" runat="server" />
        </asp:Panel>
        <asp:Panel ID="pnlLanguage" runat="server">
            <h2 id="ChangeLanguageLabel" runat="server"></h2>
            <asp:Literal ID="lblGUILanguage" runat="server" /> <asp:DropDownList ID="ddGUILanguage" runat="server" />
            <asp:Literal ID="lblContentLanguage" runat="server" /> <asp:DropDownList ID="ddContentLanguage" runat="server" />
            <asp:ImageButton ID="imbSaveLanguage" runat="server" OnClick="imbSaveLanguage_Click" />
        </asp:Panel>
        <asp:Panel ID="pnlPerson" runat="server">
            <h2 id="PersonTitleLabel" runat="server"></h2>
            <asp:Literal ID="lblCompany" runat="server" /> <span id="spnCompany" runat="server"></span>
            <asp:Literal ID="lblSalutation" runat="server" /> <span id="spnSalutation" runat="server"></span>
            <asp:Literal ID="lblSurName" runat="server" /> <span id="spnSurName" runat="server"></span>
            <asp:Literal ID="lblFirstName" runat="server" /> <span id="spnFirstName" runat="server"></span>
            <asp:Literal ID="lblJob" runat="server" /> <span id="spnlJob" runat="server"></span>
        </asp:Panel>
        <asp:Panel ID="pnlAddress" runat="server">
            <h2 id="AddressTitleLabel" runat="server"></h2>
            <asp:Literal ID="lblAddress1" runat="server" /> <span id="spnAddress1" runat="server"></span>
            <asp:Literal ID="lblAddress2" runat="server" /> <span id="spnAddress2" runat="server"></span>
            <asp:Literal ID="lblPostBox" runat="server" /> <span id="spnPostBox" runat="server"></span>
            <asp:Literal ID="lblCountryCode" runat="server" /> <span id="spnCountryCode" runat="server"></span>
            <asp:Literal ID="lblPostalCode" runat="server" /> <span id="spnPostalCode" runat="server"></span>
            <asp:Literal ID="lblCity" runat="server" /> <span id="spnCity" runat="server"></span>
            <asp:Literal ID="lblRegion" runat="server" /> <span id="spnRegion" runat="server"></span>
            <asp:Literal ID="lblAdrDistrict" runat="server" /> <span id="spnAdrDistrict" runat="server"></span>
        </asp:Panel>
        <asp:Panel ID="pnlContact" runat="server">
            <h2 id="ContactTitleLabel" runat="server"></h2>
            <asp:Literal ID="lblPhone" runat="server" /> <span id="spnPhone" runat="server"></span>
            <asp:Literal ID="lblEmail" runat="server" /> <span id="spnEmail" runat="server"></span>
        </asp:Panel>
    </form>
</body>
</html>
