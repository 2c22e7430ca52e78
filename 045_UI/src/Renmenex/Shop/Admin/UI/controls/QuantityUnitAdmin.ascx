<%@ Control Language="C#" AutoEventWireup="true" Inherits="QuantityUnitAdmin" %>
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<h2 id="HeaderPart" runat="server"></h2>
<p><asp:Label ID="LanguageLabel" runat="server" AssociatedControlID="LanguageDropDownList" /> <asp:DropDownList ID="LanguageDropDownList" runat="server" AutoPostBack="true" OnSelectedIndexChanged="LanguageDropDownList_SelectedIndexChanged" /></p>
<asp:GridView ID="QuantityUnitGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="QuantityUnitGrid_SelectedIndexChanged">
    <Columns><asp:ButtonField DataTextField="QuantityUnitName" CommandName="Select" /></Columns>
</asp:GridView>
<asp:TextBox ID="IDTextBox" runat="server" style="display:none" />
<p><asp:Label ID="QuantityUnitLabel" runat="server" AssociatedControlID="QuantityUnitTextBox" /> <asp:TextBox ID="QuantityUnitTextBox" runat="server" /></p>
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
