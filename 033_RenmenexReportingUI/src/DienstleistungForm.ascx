<%@ Control Language="C#" AutoEventWireup="true" CodeBehind="DienstleistungForm.ascx.cs" Inherits="Renmenex.Reporting.UI.DienstleistungsForm" %>
<h2 id="TitleLabel" runat="server"></h2>
<asp:Label ID="DLLabel" runat="server" AssociatedControlID="DLBox" />
<asp:TextBox ID="DLBox" runat="server" />
<asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusCheckbox" />
<asp:CheckBox ID="StatusCheckbox" runat="server" Checked="true" />
<asp:Label ID="DescriptionLabel" runat="server" AssociatedControlID="DescriptionBox" />
<asp:Label ID="ZeichenLabel" runat="server" /> <asp:Label ID="ZeichenCounter" runat="server" />
<asp:TextBox ID="DescriptionBox" runat="server" TextMode="MultiLine" />
<asp:LinkButton ID="CancelButton" runat="server" CausesValidation="false" OnClick="CancelButton_Click" />
<asp:LinkButton ID="SaveButton" runat="server" CausesValidation="false" OnClick="SaveButton_Click" />
