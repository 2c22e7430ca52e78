<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Shop.Admin.UI.controls_ArticleAdmin" %>
<%@ Register TagPrefix="shop" TagName="CategoryOverview" Src="CategoryOverview.ascx" %>
<script type="text/javascript">
function productImageWindow(imageId, lang, webId, imgId) { window.open('../ImageDialog.aspx?image_id=' + imageId + '&lang=' + lang + '&webid=' + webId, 'productimage'); }
function productFileWindow(fileId, lang, linkId) { window.open('../fileupload.aspx?image_id=' + fileId + '&Lang=' + lang + '&filecomponent=' + linkId, 'productfile'); }
// the list entry that the page makes for the product, its answer "id;0;webId" opened in its dialog
function newEntry(page, prodId) { var r = new XMLHttpRequest(); r.open('GET', page + '?prod_id=' + prodId, false); r.send(); return r.responseText.replace(/\s/g, '').split(';'); }
function CreateProductImageWindow(prodId, linkId) { var e = newEntry('CreateNewProductImage.aspx', prodId); productImageWindow(e[0], e[1], e[2], linkId); }
function CreateProductFileWindow(prodId, linkId) { var e = newEntry('CreateNewProductFile.aspx', prodId); productFileWindow(e[0], e[1], linkId); }
</script>
<asp:ValidationSummary ID="FieldValidationSummary" runat="server" />
<input type="hidden" id="ArtID" runat="server" />
<asp:Label ID="SearchMessage" runat="server" />
<h2><asp:Literal ID="ArticleDataLabel" runat="server" /></h2>
<p><asp:Label ID="ArtNrLabel" runat="server" AssociatedControlID="ArtNrTextBox" /> <asp:TextBox ID="ArtNrTextBox" runat="server" />
    <asp:ImageButton ID="ArtNrSearchButton" runat="server" ImageUrl="~/tool/img/search.gif" OnClick="ArtNrSearchButton_Click" CausesValidation="false" />
    <asp:RequiredFieldValidator ID="ArtNrFieldValidator" runat="server" ControlToValidate="ArtNrTextBox" Display="None" /></p>
<p><asp:Label ID="NewLabel" runat="server" AssociatedControlID="NewCheckBox" /> <asp:CheckBox ID="NewCheckBox" runat="server" /></p>
<p><asp:Label ID="PriceLabel" runat="server" AssociatedControlID="PriceTextBox" /> <asp:TextBox ID="PriceTextBox" runat="server" />
    <asp:RequiredFieldValidator ID="PriceFieldValidator" runat="server" ControlToValidate="PriceTextBox" Display="None" /></p>
<p><asp:Label ID="SpecialOfferLabel" runat="server" AssociatedControlID="PromotionCheckBox" /> <asp:CheckBox ID="PromotionCheckBox" runat="server" /></p>
<p><asp:Label ID="SpecialOfferPriceLabel" runat="server" AssociatedControlID="PromotionPriceTextBox" /> <asp:TextBox ID="PromotionPriceTextBox" runat="server" /></p>
<p><asp:Label ID="ManufacturerLabel" runat="server" AssociatedControlID="ManufacturerDropDownList" /> <asp:DropDownList ID="ManufacturerDropDownList" runat="server" /></p>
<p><asp:Label ID="RetailCodeLabel" runat="server" AssociatedControlID="RetailCodeDropDownList" /> <asp:DropDownList ID="RetailCodeDropDownList" runat="server" /></p>
<p><asp:Label ID="QuantityLabel" runat="server" AssociatedControlID="QuantityDropDownList" /> <asp:DropDownList ID="QuantityDropDownList" runat="server" /></p>
<p><asp:Label ID="MwStLabel" runat="server" AssociatedControlID="MwStDropDownList" /> <asp:DropDownList ID="MwStDropDownList" runat="server" /></p>
<p><asp:Label ID="StatusLabel" runat="server" AssociatedControlID="StatusDropDownList" /> <asp:DropDownList ID="StatusDropDownList" runat="server" /></p>
<h3 id="CategoryLabel" runat="server"></h3>
<asp:BulletedList ID="CategoriesList" runat="server" />
<span id="PlaceholderLabel" runat="server"></span>
<asp:LinkButton ID="AddCategoriesLinkButton" runat="server" OnClick="AddCategoriesLinkButton_Click" />
<h3 id="DocumentLabel" runat="server"></h3>
<ul id="DocumentList" runat="server"></ul>
<asp:PlaceHolder ID="ImagePlaceholder" runat="server" />
<h2><asp:Literal ID="ArticleDescriptionLabel" runat="server" /></h2>
<p><asp:Label ID="LanguageLabel" runat="server" AssociatedControlID="LanguageDropDownList" />
    <asp:DropDownList ID="LanguageDropDownList" runat="server" AutoPostBack="true" OnSelectedIndexChanged="LanguageDropDownList_SelectedIndexChanged" />
    <asp:TextBox ID="CurrentLanguage" runat="server" style="display:none" /></p>
<p><asp:Label ID="TitleLabel" runat="server" AssociatedControlID="TitleTextBox" /> <asp:TextBox ID="TitleTextBox" runat="server" />
    <asp:ImageButton ID="TitleSearchButton" runat="server" ImageUrl="~/tool/img/search.gif" OnClick="TitleSearchButton_Click" CausesValidation="false" />
    <asp:RequiredFieldValidator ID="TitleFieldValidator" runat="server" ControlToValidate="TitleTextBox" Display="None" /></p>
<p><asp:Label ID="Description1Label" runat="server" AssociatedControlID="Description1TextBox" /> <asp:TextBox ID="Description1TextBox" runat="server" /></p>
<p><asp:Label ID="Description2Label" runat="server" AssociatedControlID="Description2TextBox" /> <asp:TextBox ID="Description2TextBox" runat="server" /></p>
<p><asp:Label ID="Text1Label" runat="server" AssociatedControlID="Text1TextBox" /> <asp:TextBox ID="Text1TextBox" runat="server" TextMode="MultiLine" /></p>
<p><asp:Label ID="Text2Label" runat="server" AssociatedControlID="Text2TextBox" /> <asp:TextBox ID="Text2TextBox" runat="server" TextMode="MultiLine" /></p>
<asp:Button ID="SaveButton" runat="server" OnClick="SaveButton_Click" />
<asp:Button ID="CancelButton" runat="server" OnClick="CancelButton_Click" CausesValidation="false" />
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click" CausesValidation="false" />
<asp:Button ID="SearchButton" runat="server" OnClick="SearchButton_Click" CausesValidation="false" />
<asp:Button ID="NewButton" runat="server" OnClick="CancelButton_Click" CausesValidation="false" />
<div id="CategoriesPopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="CategoriesPopupTitleLiteral" runat="server" /> <asp:ImageButton ID="CategoriesClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="ClosePopup_Click" CausesValidation="false" />
    <shop:CategoryOverview ID="CatC" runat="server" />
    <asp:Button ID="CloseCategoriesButton" runat="server" OnClick="OKPopup_Click" CausesValidation="false" />
</div>
<div id="SearchPopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="SearchTitleLiteral" runat="server" /> <asp:ImageButton ID="SearchClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="ClosePopup_Click" CausesValidation="false" />
    <p><asp:Label ID="ArtNrSearchLabel" runat="server" AssociatedControlID="ArtNrSearchTextBox" /> <asp:TextBox ID="ArtNrSearchTextBox" runat="server" /></p>
    <p><asp:Label ID="ManufacturerSearchLabel" runat="server" AssociatedControlID="ManufacturerSearchDropDownList" /> <asp:DropDownList ID="ManufacturerSearchDropDownList" runat="server" /></p>
    <p><asp:Label ID="TitleSearchLabel" runat="server" AssociatedControlID="TitleSearchTextBox" /> <asp:TextBox ID="TitleSearchTextBox" runat="server" /></p>
    <p><asp:Label ID="PromotionsSearchLabel" runat="server" /> <input type="checkbox" id="PromotionsSearchCheckBox" runat="server" /></p>
    <shop:CategoryOverview ID="SCatO" runat="server" />
    <div id="SearchResultGridDiv" runat="server" visible="false">
    <asp:GridView ID="SearchResultGrid" runat="server" AutoGenerateColumns="false" AllowSorting="true"
        OnSelectedIndexChanged="SearchResultGrid_SelectedIndexChanged" OnSorting="SearchResultGrid_Sorting">
        <Columns>
            <asp:ButtonField DataTextField="Nr" CommandName="Select" SortExpression="0 productNr Ascending" />
            <asp:BoundField DataField="Description1" SortExpression="1 description1 Ascending" />
            <asp:BoundField DataField="PriceFormat" SortExpression="2 price Ascending" />
        </Columns>
    </asp:GridView>
    </div>
    <asp:Button ID="SearchDialogButton" runat="server" OnClick="SearchDialogButton_Click" CausesValidation="false" />
    <asp:Button ID="CancelSearchDialogButton" runat="server" OnClick="CancelSearchDialogButton_Click" CausesValidation="false" />
</div>
<div id="DeletePopUp" runat="server" visible="false" class="popup">
    <asp:Literal ID="DeleteLiteral" runat="server" /> <asp:ImageButton ID="DeleteClose" runat="server" ImageUrl="~/tool/img/close.gif" OnClick="CloseDeletePopup_Click" CausesValidation="false" />
    <p><asp:Literal ID="DeleteMessage" runat="server" /></p>
    <asp:Button ID="DeleteOKButton" runat="server" OnClick="DeleteOKButton_Click" CausesValidation="false" />
    <asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" CausesValidation="false" />
</div>
