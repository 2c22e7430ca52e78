<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.controls_ScaledPriceAdmin" %>
<h2 id="HeaderPart" runat="server"></h2>
<input type="hidden" id="QuantityPriceID" runat="server" />
<p><span id="ArtNrLabel" runat="server"></span> <span id="ArtNrTextLabel" runat="server"></span></p>
<p><span id="ProductLabel" runat="server"></span> <span id="ProductTextLabel" runat="server"></span></p>
<asp:GridView ID="QuantityPriceGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="QuantityPrice_SelectedIndexChanged">
    <Columns>
        <asp:ButtonField DataTextField="Quantity" CommandName="Select" />
        <asp:BoundField DataField="PriceFormat" />
    </Columns>
</asp:GridView>
<p><asp:Label ID="QuantityLabel" runat="server" AssociatedControlID="QuantityTextBox" /> <asp:TextBox ID="QuantityTextBox" runat="server" /></p>
<p><asp:Label ID="PriceLabel" runat="server" AssociatedControlID="PriceTextBox" /> <asp:TextBox ID="PriceTextBox" runat="server" /></p>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
<asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" />
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click" />
<div id="DeletePopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="DeleteLiteral" runat="server" /> <asp:ImageButton ID="DeleteClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="CloseDeletePopup_Click" />
    <p><asp:Literal ID="DeleteMessage" runat="server" /></p>
    <asp:Button ID="DeleteOKButton" runat="server" OnClick="DeleteOKButton_Click" />
    <asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" />
</div>
