<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.StatisticUI.Tools.STAT.StatRights" %>
<h2><asp:Literal ID="lbStatisticsRights" runat="server" /></h2>
<p><asp:Literal ID="ltInfo" runat="server" /></p>
<asp:TextBox ID="txtSearchAll" runat="server" /> <asp:Literal ID="ltUpdateSearch1" runat="server" />
<h3><asp:Literal ID="ltAllHeader" runat="server" /></h3>
<ul><asp:Repeater ID="rptAllRights" runat="server"><ItemTemplate><li data-id='<%# Eval("Id") %>'><%# Eval("Name") %></li></ItemTemplate></asp:Repeater></ul>
<asp:TextBox ID="txtSearchDefined" runat="server" /> <asp:Literal ID="ltUpdateSearch2" runat="server" />
<h3><asp:Literal ID="ltDefineHeader" runat="server" /></h3>
<fieldset><legend><asp:Literal ID="lbStatisticsProperties" runat="server" /></legend>
    <asp:HiddenField ID="CurrentStatID" runat="server" />
    <span id="lbTitle" runat="server"></span> <asp:TextBox ID="txtStatTitle" runat="server" />
    <asp:RequiredFieldValidator ID="RequiredFieldValidator1" runat="server" ControlToValidate="txtStatTitle" ValidationGroup="StatRights" Text="*" /><br />
    <span id="lbNote" runat="server"></span> <asp:TextBox ID="txtStatNote" runat="server" TextMode="MultiLine" /><br />
    <span id="OutputTypeLabel" runat="server"></span> <asp:DropDownList ID="ddlFileType" runat="server" /><br />
    <span id="lbNotification" runat="server"></span> <asp:CheckBox ID="cboSwitch" runat="server" />
    <asp:Literal ID="lbNoticeTo" runat="server" /> <asp:TextBox ID="txtRecipients" runat="server" /><br />
    <asp:Button ID="btnGenerate" runat="server" ValidationGroup="StatRights" OnClick="btnGenerate_Click" />
    <asp:Button ID="btnClose" runat="server" CausesValidation="false" />
    <asp:Button ID="btnReset" runat="server" CausesValidation="false" OnClick="btnReset_Click" />
</fieldset>
