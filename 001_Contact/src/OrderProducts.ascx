<%@ Control Language="C#" AutoEventWireup="true" Inherits="OrderProductsEditor" %>
<%@ Register TagPrefix="uc" TagName="CategoryOverview" Src="CategoryOverview.ascx" %>
<div id="NewOrder" runat="server">
<asp:ImageButton ID="NewImageButton" runat="server" OnClick="NewImageButton_Click" AlternateText="Neu" />
</div>
<div id="OrderPanel" runat="server" visible="false">
<div id="OrderProductPanel" runat="server">
<asp:GridView ID="ProductGrid" runat="server" AutoGenerateColumns="false" ShowFooter="true" OnRowDataBound="ProductGrid_RowDataBound" OnRowEditing="ProductGrid_RowEditing" OnRowDeleting="ProductGrid_RowDeleting">
    <Columns>
        <asp:TemplateField><ItemTemplate><asp:TextBox ID="QuantityTextBox" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:BoundField ReadOnly="true" />
        <asp:BoundField DataField="Nr" ReadOnly="true" />
        <asp:TemplateField><ItemTemplate><asp:Literal ID="ProductNameLiteral" runat="server" />
            <asp:Label ID="ProductSerialLabel" runat="server" /> <asp:TextBox ID="ProductSerialTextBox" runat="server" />
            <asp:Label ID="ProductLicenceLabel" runat="server" /> <asp:TextBox ID="ProductLicenceTextBox" runat="server" />
            <asp:Label ID="ProductCommentLabel" runat="server" /> <asp:TextBox ID="ProductCommentTextBox" runat="server" /></ItemTemplate></asp:TemplateField>
        <asp:BoundField DataField="PriceOrderProductFormat" ReadOnly="true" />
        <asp:BoundField DataField="TotalFormat" ReadOnly="true" />
        <asp:BoundField DataField="TotalInclTaxFormat" ReadOnly="true" />
        <asp:CommandField ShowDeleteButton="true" />
    </Columns>
</asp:GridView>
</div>
<asp:Button ID="OrderSearchButton" runat="server" OnClick="OrderSearchButton_Click" Text="Suchen" />
<asp:Button ID="OrderSaveButton" runat="server" OnClick="OrderSaveButton_Click" Text="Speichern" />
<asp:Button ID="OrderCancelButton" runat="server" OnClick="OrderCancelButton_Click" Text="Abbrechen" />
</div>
<div id="OrderShippingPanel" runat="server" visible="false">
<asp:Label ID="DeliveryDateLabel" runat="server" />
<asp:TextBox ID="DeliveryDateTextBox" runat="server" />
<asp:Label ID="SpecialLabel" runat="server" />
<asp:TextBox ID="SpecialTextBox" runat="server" />
<asp:Label ID="CommentLabel" runat="server" />
<asp:TextBox ID="CommentTextBox" runat="server" />
<asp:Label ID="PaymentLabel" runat="server" />
<asp:DropDownList ID="PaymentDropDown" runat="server" AutoPostBack="true" OnSelectedIndexChanged="PaymentDropDown_SelectedIndexChanged" />
<div id="CCardPropertiesList" runat="server">
<span id="CCardTitleLabel" runat="server"></span>
<asp:Label ID="CCardCompanyLabel" runat="server" />
<asp:DropDownList ID="CCardCompanyDropDown" runat="server" />
<asp:Label ID="CCardNrLabel" runat="server" />
<asp:TextBox ID="CCardNrTextBox" runat="server" />
<asp:Label ID="CCardExpiresLabel" runat="server" />
<asp:TextBox ID="CCardExpiresTextbox" runat="server" />
<asp:Label ID="CCardOwnerLabel" runat="server" />
<asp:TextBox ID="CCardOwnerTextBox" runat="server" />
</div>
<div id="ShippingAddressList" runat="server">
<asp:Label ID="SalutationLabel" runat="server" />
<asp:RadioButtonList ID="SalutationRadioButtonList" runat="server" RepeatDirection="Horizontal" />
<asp:Label ID="FirstNameLabel" runat="server" />
<asp:TextBox ID="FirstNameTextBox" runat="server" />
<asp:Label ID="LastNameLabel" runat="server" />
<asp:TextBox ID="LastNameTextBox" runat="server" />
<asp:Label ID="CompanyLabel" runat="server" />
<asp:TextBox ID="CompanyTextBox" runat="server" />
<asp:Label ID="Address1Label" runat="server" />
<asp:TextBox ID="Address1TextBox" runat="server" />
<asp:Label ID="Address2Label" runat="server" />
<asp:TextBox ID="Address2TextBox" runat="server" />
<asp:Label ID="ZIPCityLabel" runat="server" />
<asp:TextBox ID="ZIPTextBox" runat="server" />
<asp:TextBox ID="CityTextBox" runat="server" />
<asp:Label ID="EMailLabel" runat="server" />
<asp:TextBox ID="EMailTextBox" runat="server" />
<asp:Label ID="PhoneLabel" runat="server" />
<asp:TextBox ID="PhoneTextBox" runat="server" />
<asp:Label ID="CountryLabel" runat="server" />
<asp:DropDownList ID="CountryDropDown" runat="server" />
</div>
<asp:Button ID="ShippingSaveButton" runat="server" OnClick="ShippingSaveButton_Click" Text="Speichern" />
<asp:Button ID="ShippingCancelButton" runat="server" OnClick="ShippingCancelButton_Click" Text="Abbrechen" />
</div>
<div id="SearchPanel" runat="server" visible="false">
<span id="SearchTitleLabel" runat="server"></span>
<asp:ImageButton ID="SearchCloseImageButton" runat="server" AlternateText="x" />
<asp:Label ID="ArtNrSearchLabel" runat="server" />
<asp:TextBox ID="ArtNrSearchTextBox" runat="server" />
<asp:Label ID="ManufacturerSearchLabel" runat="server" />
<asp:DropDownList ID="ManufacturerSearchDropDownList" runat="server" />
<asp:Label ID="TitleSearchLabel" runat="server" />
<asp:TextBox ID="TitleSearchTextBox" runat="server" />
<asp:Label ID="PromotionsSearchLabel" runat="server" />
<input type="checkbox" id="PromotionsSearchCheckBox" runat="server" />
<asp:Button ID="SearchButton" runat="server" OnClick="SearchButton_Click" Text="Suchen" />
<asp:Button ID="SearchCancelButton" runat="server" OnClick="SearchCancelButton_Click" Text="Abbrechen" />
<asp:Label ID="SearchMessage" runat="server" />
<uc:CategoryOverview ID="SearchCategoryOverview" runat="server" />
<div id="SearchResultGridDiv" runat="server" visible="false">
<asp:GridView ID="SearchResultGrid" runat="server" AutoGenerateColumns="false" AllowSorting="true" OnRowCommand="SearchResultGrid_RowCommand" OnRowDataBound="SearchResultGrid_RowDataBound" OnSorting="SearchResultGrid_Sorting">
    <Columns>
        <asp:BoundField DataField="Nr" SortExpression="0 productNr Ascending" />
        <asp:BoundField DataField="Description1" SortExpression="1 description1 Ascending" />
        <asp:BoundField DataField="PriceFormat" />
        <asp:TemplateField><ItemTemplate><asp:ImageButton ID="SelectButton" runat="server" CommandName="AddProduct" AlternateText="+" /></ItemTemplate></asp:TemplateField>
    </Columns>
</asp:GridView>
</div>
</div>
<div id="DeletePanel" runat="server" visible="false">
<span id="DeleteTitleLabel" runat="server"></span>
<asp:ImageButton ID="DeleteCloseImageButton" runat="server" AlternateText="x" />
<span id="DeleteTextLabel" runat="server"></span>
<asp:Button ID="DeleteDeleteButton" runat="server" OnClick="DeleteDeleteButton_Click" Text="Löschen" />
<asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" Text="Abbrechen" />
</div>
