<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.FormSettings" %>
<asp:TextBox ID="txbFormID" runat="server" Visible="false" />
<asp:TextBox ID="txbStatus" runat="server" Visible="false" />
<h2 id="lblFormulareTitle" runat="server"></h2>
<div><span id="lblFormName" runat="server"></span> <span id="lblFormNameTitle" runat="server"></span></div>
<div><span id="lblFormDescription" runat="server"></span> <span id="lblFormDescriptonText" runat="server"></span></div>
<div><span id="lblStatus" runat="server"></span> <span id="lblStatusValue" runat="server"></span></div>
<div><span id="lblPassword" runat="server"></span> <asp:CheckBox ID="ckbPassword" runat="server" /></div>
<div><span id="lblPasswordCreation" runat="server"></span> <asp:CheckBox ID="ckbPasswordCreate" runat="server" /></div>
<div><span id="lblPasswordGenerate" runat="server"></span> <asp:CheckBox ID="ckbPasswordGenerate" runat="server" /></div>
<div><span id="lblPasswordLength" runat="server"></span> <asp:DropDownList ID="ddlPasswordLength" runat="server">
    <asp:ListItem Value="4" /><asp:ListItem Value="5" /><asp:ListItem Value="6" /><asp:ListItem Value="7" /><asp:ListItem Value="8" />
    <asp:ListItem Value="9" /><asp:ListItem Value="10" /><asp:ListItem Value="11" /><asp:ListItem Value="12" /></asp:DropDownList></div>
<div><span id="lblOptIn" runat="server"></span> <asp:DropDownList ID="ddlOptIn" runat="server">
    <asp:ListItem Value="0" Text="-" /><asp:ListItem Value="1" Text="Single-Opt-In" /><asp:ListItem Value="2" Text="Double-Opt-In" /><asp:ListItem Value="3" Text="Bestätigung" /></asp:DropDownList></div>
<div><span id="lblOptOut" runat="server"></span> <asp:DropDownList ID="ddlOptOut" runat="server">
    <asp:ListItem Value="0" Text="-" /><asp:ListItem Value="1" Text="Single-Opt-Out" /><asp:ListItem Value="2" Text="Double-Opt-Out" /></asp:DropDownList></div>
<div><span id="lblActivateHash" runat="server"></span> <asp:CheckBox ID="chkActivateHash" runat="server" /></div>
<div><span id="lblIPRestriction" runat="server"></span> <asp:CheckBox ID="chkIPRestriction" runat="server" /></div>
<div><span id="lblLimitNumberEmailSend" runat="server"></span> <asp:TextBox ID="txtLimitNumberEmailSend" runat="server" /></div>
<div><span id="lblMaxNumberUnsuccessfullyLogin" runat="server"></span> <asp:TextBox ID="txtMaxNumberUnsuccessfullyLogin" runat="server" /></div>
<div><span id="lblBlockingMessage" runat="server"></span> <asp:TextBox ID="txtBlockingMessage" runat="server" /></div>
<div><span id="lblDifferentPasswordInForm" runat="server"></span> <asp:CheckBox ID="chkDifferentPasswordInForm" runat="server" /></div>
<asp:Button ID="butSave" runat="server" OnClick="butSave_Click" />
<asp:Button ID="butClear" runat="server" OnClick="butClear_Click" />
