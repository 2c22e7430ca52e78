<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.controls_ProductPoolAdmin" %>
<input type="hidden" id="ProdIDTextBox" runat="server" />
<input type="hidden" id="PoolIDTextBox" runat="server" />
<h2 id="HeaderPart" runat="server"></h2>
<p><span id="ArtNrLabel" runat="server"></span> <span id="ArtNrTextLabel" runat="server"></span></p>
<p><span id="ProductLabel" runat="server"></span> <span id="ProductTextLabel" runat="server"></span></p>
<p><asp:Label ID="PoolLabel" runat="server" AssociatedControlID="PoolTextBox" /> <asp:TextBox ID="PoolTextBox" runat="server" ReadOnly="true" />
    <asp:ImageButton ID="EditPoolButton" runat="server" ImageUrl="~/tool/img/edit.gif" OnClick="EditPoolButton_Click" /></p>
<div id="ProductsGridDiv" runat="server">
<asp:GridView ID="ProductsGrid" runat="server" AutoGenerateColumns="false" OnRowDataBound="ProductsGrid_RowDataBound">
    <Columns>
        <asp:BoundField DataField="Nr" />
        <asp:BoundField DataField="Description1" />
        <asp:TemplateField><ItemTemplate>
            <asp:ImageButton ID="ImageButton1" runat="server" ImageUrl="~/tool/img/edit.gif" OnClick="EditProductButton_Click" />
            <asp:ImageButton ID="ImageButton2" runat="server" ImageUrl="~/tool/img/up.gif" OnClick="UpProductButton_Click" />
        </ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
</div>
<asp:Button ID="AddButton" runat="server" OnClick="AddButton_Click" />
<asp:Button ID="RemoveButton" runat="server" OnClick="RemoveButton_Click" />
<asp:Button ID="NewPoolButton" runat="server" OnClick="NewPoolButton_Click" />
<div id="SearchPoolPopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="SearchTitleLiteral" runat="server" /> <asp:ImageButton ID="SearchClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="ClosePopup_Click" />
    <p><asp:Label ID="DescriptionSearchLabel" runat="server" AssociatedControlID="DescriptionSearchTextBox" /> <asp:TextBox ID="DescriptionSearchTextBox" runat="server" /></p>
    <div id="SearchPoolDiv" runat="server">
    <asp:GridView ID="PoolGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="PoolGrid_SelectedIndexChanged">
        <Columns><asp:ButtonField DataTextField="Description" CommandName="Select" /></Columns>
    </asp:GridView>
    </div>
    <asp:Button ID="SearchDialogButton" runat="server" OnClick="SearchDialogButton_Click" />
    <asp:Button ID="CancelSearchButton" runat="server" OnClick="CancelSearchButton_Click" />
</div>
<div id="CreatePoolPopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="CreatePoolTitleLiteral" runat="server" /> <asp:ImageButton ID="CreateClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="ClosePopup_Click" />
    <p><span id="PoolNrLabel" runat="server"></span> <span id="PoolNrTextLabel" runat="server"></span></p>
    <p><asp:Label ID="CreateDescriptionLabel" runat="server" AssociatedControlID="CreateDescriptionTextBox" /> <asp:TextBox ID="CreateDescriptionTextBox" runat="server" /></p>
    <asp:Button ID="SavePoolButton" runat="server" OnClick="SavePoolButton_Click" />
    <asp:Button ID="CancelPoolButton" runat="server" OnClick="CancelPoolButton_Click" />
    <asp:Button ID="DeletePoolButton" runat="server" OnClick="DeletePoolButton_Click" />
</div>
<div id="DeletePopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="DeleteLiteral" runat="server" /> <asp:ImageButton ID="DeleteClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="CloseDeletePopup_Click" />
    <p><asp:Literal ID="DeleteMessage" runat="server" /></p>
    <asp:Button ID="DeleteOKButton" runat="server" OnClick="DeleteOKButton_Click" />
    <asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" />
</div>
