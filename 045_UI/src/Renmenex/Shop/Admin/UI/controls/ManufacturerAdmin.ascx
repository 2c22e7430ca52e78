<%@ Control Language="C#" AutoEventWireup="true" Inherits="ManufacturerAdmin" %>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<h2 id="HeaderPart" runat="server"></h2>
<asp:GridView ID="ManufacturerGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="ManufacturerGrid_SelectedIndexChanged">
    <Columns><asp:ButtonField DataTextField="Manufacturername" CommandName="Select" /></Columns>
</asp:GridView>
<asp:TextBox ID="IDTextBox" runat="server" style="display:none" />
<p><asp:Label ID="ManufacturerLabel" runat="server" AssociatedControlID="ManufacturerTextBox" /> <asp:TextBox ID="ManufacturerTextBox" runat="server" />
<asp:RequiredFieldValidator ID="ManufacturerValidator" runat="server" ControlToValidate="ManufacturerTextBox" Display="None" /></p>
<p><asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusDropDownList" /> <asp:DropDownList ID="StatusDropDownList" runat="server" /></p>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
<asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" CausesValidation="false" />
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click" CausesValidation="false" />
<div id="DeletePopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="DeleteLiteral" runat="server" /> <asp:ImageButton ID="DeleteClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="CloseDeletePopup_Click" CausesValidation="false" />
    <p><asp:Literal ID="DeleteMessage" runat="server" /></p>
    <asp:Button ID="DeleteOKButton" runat="server" OnClick="DeleteOKButton_Click" CausesValidation="false" />
    <asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" CausesValidation="false" />
</div>
