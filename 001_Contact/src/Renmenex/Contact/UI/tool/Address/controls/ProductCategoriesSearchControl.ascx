<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.controls.ProductCategoriesSearchControl" %>
<%@ Register TagPrefix="uc" TagName="CategoryOverview" Src="../infocontrols/CategoryOverview.ascx" %>
<asp:TextBox ID="txbContactType" runat="server" />
<asp:Panel ID="CategoryPanel" runat="server"></asp:Panel>
<div id="CategoriesTitle" runat="server"></div>
<table><tr><td id="ViewTab1" runat="server"></td></tr></table>
<asp:LinkButton ID="ViewPart1LinkButton" runat="server" OnClick="ViewPart1LinkButton_Click" />
<table><tr><td id="ViewTab2" runat="server"></td></tr></table>
<asp:LinkButton ID="ViewPart2LinkButton" runat="server" OnClick="ViewPart2LinkButton_Click" />
<table><tr><td id="ViewTab3" runat="server"></td></tr></table>
<asp:LinkButton ID="ViewPart3LinkButton" runat="server" OnClick="ViewPart3LinkButton_Click" />
<table><tr><td id="ViewTab4" runat="server"></td></tr></table>
<asp:LinkButton ID="ViewPart4LinkButton" runat="server" OnClick="ViewPart4LinkButton_Click" />
<asp:MultiView ID="MultiView" runat="server" OnActiveViewChanged="MultiView_ActiveViewChanged">
<asp:View ID="ViewPart1" runat="server">
<div id="ViewPart1IntroLabel" runat="server"></div>
<asp:RadioButtonList ID="CategoriesRadioButtonList" runat="server" />
<asp:Button ID="ViewPart1NextButton" runat="server" OnClick="ViewPart1NextButton_Click" />
</asp:View>
<asp:View ID="ViewPart2" runat="server">
<div id="ViewPart2IntroLabel" runat="server"></div>
<div id="ViewPart2CategoriesLabel" runat="server"></div>
<asp:Button ID="ViewPart2BackButton" runat="server" OnClick="ViewPart2BackButton_Click" />
<asp:Button ID="ViewPart2NextButton" runat="server" OnClick="ViewPart2NextButton_Click" />
<asp:Button ID="DeleteButton" runat="server" OnClick="DeleteButton_Click" />
<div id="Div1" runat="server">
<h3 id="ProductHeaderItem" runat="server"></h3>
<div id="NewOrder" runat="server"><asp:ImageButton ID="NewImageButton" runat="server" OnClick="NewImageButton_Click" /></div>
<div id="OrderPanel" runat="server"><div id="OrderProductPanel" runat="server">
<asp:GridView ID="ProductGrid" runat="server" AutoGenerateColumns="false" OnRowDeleting="ProductGrid_RowDeleting"><Columns><asp:CommandField ShowDeleteButton="true" /><asp:BoundField DataField="Nr" /><asp:BoundField DataField="Description1" /><asp:BoundField DataField="PriceFormat" /></Columns></asp:GridView>
</div></div>
<div id="ProductSearchPanel" runat="server" visible="false">
<h4 id="ProductTitleSearchLabel" runat="server"></h4>
<asp:ImageButton ID="ImageButton1" runat="server" />
<asp:Label ID="ArtNrSearchLabel" runat="server" /> <asp:TextBox ID="ArtNrSearchTextBox" runat="server" />
<asp:Label ID="ManufacturerSearchLabel" runat="server" /> <asp:DropDownList ID="ManufacturerSearchDropDownList" runat="server" />
<asp:Label ID="TitleSearchLabel" runat="server" /> <asp:TextBox ID="TitleSearchTextBox" runat="server" />
<asp:Label ID="PromotionsSearchLabel" runat="server" /> <input type="checkbox" id="PromotionsSearchCheckBox" runat="server" />
<uc:CategoryOverview ID="SearchCategoryOverview" runat="server" />
<asp:Button ID="ProductSearchButton" runat="server" OnClick="ProductSearchButton_Click" />
<asp:Button ID="ProductCancelButton" runat="server" OnClick="ProductCancelButton_Click" />
<div id="SearchResultGridDiv" runat="server">
<asp:GridView ID="SearchResultGrid" runat="server" OnRowDataBound="SearchResultGrid_RowDataBound" AutoGenerateColumns="false" AllowSorting="true" OnSorting="SearchResultGrid_Sorting" OnSelectedIndexChanging="SearchResultGrid_SelectedIndexChanging" OnRowCommand="SearchResultGrid_RowCommand"><Columns><asp:BoundField DataField="Nr" SortExpression="0 productNr Ascending" /><asp:BoundField DataField="Description1" /><asp:BoundField DataField="PriceFormat" /><asp:CommandField ShowSelectButton="true" /><asp:TemplateField><ItemTemplate><asp:ImageButton ID="SelectNotProduct" runat="server" CommandName="SelectNo" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
</div>
</div>
</div>
</asp:View>
<asp:View ID="ViewPart3" runat="server">
<div id="ViewPart3IntroLabel" runat="server"></div>
<div id="ViewPart3CategoriesLabel" runat="server"></div>
<div id="NewCategoriesLabel" runat="server"></div>
<asp:TextBox ID="CategoriesTextBox" runat="server" />
<asp:Button ID="ViewPart3BackButton" runat="server" OnClick="ViewPart3BackButton_Click" />
<asp:Button ID="ViewPart3NextButton" runat="server" OnClick="ViewPart3NextButton_Click" />
<asp:Label ID="SearchMessageLabel" runat="server" />
<asp:GridView ID="PeopleGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" OnPageIndexChanging="PeopleGrid_PageIndexChanging"><Columns><asp:BoundField DataField="surname" /><asp:BoundField DataField="firstname" /><asp:BoundField DataField="city" /><asp:BoundField DataField="email" /><asp:BoundField DataField="contact_id" /></Columns></asp:GridView>
<asp:GridView ID="CompaniesGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" OnPageIndexChanging="CompaniesGrid_PageIndexChanging" OnRowDataBound="CompaniesGrid_RowDataBound"><Columns><asp:BoundField DataField="company" /><asp:BoundField DataField="address_1" /><asp:BoundField DataField="city" /><asp:BoundField DataField="contact_id" /></Columns></asp:GridView>
</asp:View>
<asp:View ID="ViewPart4" runat="server">
<div id="ViewPart4IntroLabel" runat="server"></div>
<div id="ViewPart4CategoriesLabel" runat="server"></div>
<div id="CategoryContactLabel" runat="server"></div>
<asp:DropDownList ID="CategoryContactDropDown" runat="server" />
<asp:Button ID="ViewPart4BackButton" runat="server" OnClick="ViewPart4BackButton_Click" />
<asp:Button ID="GenerateButton" runat="server" OnClick="GenerateButton_Click" />
</asp:View></asp:MultiView>
<div id="DeletePanel" runat="server" Visible="false">
<div id="DeleteTitleLabel" runat="server"></div>
<asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
<div id="DeleteTextLabel" runat="server"></div>
<div id="DeleteCategoryLabel" runat="server"></div>
<asp:Button ID="DeleteDeleteButton" runat="server" OnClick="DeleteDeleteButton_Click" />
<asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" />
</div>
