<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.tool.Address.controls.ContactCategoriesSearchControl" %>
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
<asp:ImageButton ID="imbPersonTypeA" runat="server" OnClick="imbType_CA_Click" />
<asp:ImageButton ID="imbPersonTypeB" runat="server" />
<asp:ImageButton ID="imbCompanyTypeB" runat="server" />
<asp:ImageButton ID="imbCompanyTypeA" runat="server" OnClick="imbType_FA_Click" />
<asp:TextBox ID="txbContactType" runat="server" />
<asp:TextBox ID="txbContactID" runat="server" />
<asp:Panel ID="pnlPerson" runat="server"></asp:Panel>
<div id="PersonTitleLabel" runat="server"></div>
<div id="Ul1" runat="server"></div>
<li id="rowCompany" runat="server">
<asp:Literal ID="lblCompany" runat="server" />
<asp:TextBox ID="txbCompany" runat="server" />
</li>
<li id="rowSalutationID" runat="server">
<asp:Literal ID="lblSalutationID" runat="server" />
<asp:DropDownList ID="ddlSalutationID" runat="server" DataTextField="SalutationSingular" DataValueField="ID" />
</li>
<li id="rowTitleID" runat="server">
<asp:Literal ID="lblTitleID" runat="server" />
<asp:DropDownList ID="ddlTitleID" runat="server" DataTextField="Titlename" DataValueField="ID" />
</li>
<li id="rowSurName" runat="server">
<asp:Literal ID="lblSurName" runat="server" />
<asp:TextBox ID="txbSurName" runat="server" />
</li>
<li id="rowFirstName" runat="server">
<asp:Literal ID="lblFirstName" runat="server" />
<asp:TextBox ID="txbFirstName" runat="server" />
</li>
<li id="rowadrMiddleName" runat="server">
<asp:Literal ID="lbladrMiddleName" runat="server" />
<asp:TextBox ID="txbadrMiddleName" runat="server" />
</li>
<li id="rowPositionID" runat="server">
<asp:Literal ID="lblPositionID" runat="server" />
<asp:DropDownList ID="ddlPositionID" runat="server" DataTextField="Positionname" DataValueField="ID" />
</li>
<li id="rowadrJob_position" runat="server">
<asp:Literal ID="lbladrJob_position" runat="server" />
<asp:TextBox ID="txbadrJob_position" runat="server" />
</li>
<li id="rowJobID" runat="server">
<asp:Literal ID="lbljobID" runat="server" />
<asp:DropDownList ID="ddlJobID" runat="server" DataTextField="Jobname" DataValueField="ID" />
</li>
<li id="rowadrJob" runat="server">
<asp:Literal ID="lbladrJob" runat="server" />
<asp:TextBox ID="txbadrJob" runat="server" />
</li>
<li id="rowBranchID" runat="server">
<asp:Literal ID="lblBranchID" runat="server" />
<asp:DropDownList ID="ddlBranchID" runat="server" DataTextField="Branchname" DataValueField="ID" />
</li>
<li id="rowadrBranch" runat="server">
<asp:Literal ID="lbladrBranch" runat="server" />
<asp:TextBox ID="txbadrBranch" runat="server" />
</li>
<li id="rowEmployeeID" runat="server">
<asp:Literal ID="lblEmployeeID" runat="server" />
<asp:DropDownList ID="ddlEmployeeID" runat="server" DataTextField="Employees" DataValueField="ID" />
</li>
<li id="rowadrEmployee" runat="server">
<asp:Literal ID="lbladrEmployee" runat="server" />
<asp:TextBox ID="txbadrEmployee" runat="server" />
</li>
<li id="rowDepartementID" runat="server">
<asp:Literal ID="lblDepartementID" runat="server" />
<asp:DropDownList ID="ddlDepartementID" runat="server" DataTextField="DepartmentName" DataValueField="ID" />
</li>
<li id="rowadrDepartement" runat="server">
<asp:Literal ID="lbladrDepartement" runat="server" />
<asp:TextBox ID="txbadrDepartement" runat="server" />
</li>
<li id="rowDateOfBirth" runat="server">
<asp:Literal ID="lblDateOfBirth" runat="server" />
<asp:TextBox ID="txbDateOfBirth" runat="server" />
</li>
<li id="rowCompanyFormation" runat="server">
<asp:Literal ID="lblCompanyFormation" runat="server" />
<asp:TextBox ID="txbCompanyFormation" runat="server" />
</li>
<li id="rowSexID" runat="server">
<asp:Literal ID="lblSexID" runat="server" />
<asp:DropDownList ID="ddlSexID" runat="server" DataTextField="SexName" DataValueField="ID" />
</li>
<li id="rowMaritalStatusID" runat="server">
<asp:Literal ID="lblMaritalStatusID" runat="server" />
<asp:DropDownList ID="ddlMaritalStatusID" runat="server" />
</li>
<asp:Panel ID="pnlAddress" runat="server"></asp:Panel>
<div id="AddressTitleLabel" runat="server"></div>
<div id="tblAddress" runat="server"></div>
<li id="rowAddress1" runat="server">
<asp:Literal ID="lblAddress1" runat="server" />
<asp:TextBox ID="txbAddress1" runat="server" />
</li>
<li id="rowAddress2" runat="server">
<asp:Literal ID="lblAddress2" runat="server" />
<asp:TextBox ID="txbAddress2" runat="server" />
</li>
<li id="rowPostBox" runat="server">
<asp:Literal ID="lblPostBox" runat="server" />
<asp:TextBox ID="txbPostBox" runat="server" />
</li>
<li id="rowCountryCode" runat="server">
<asp:Literal ID="lblCountryCode" runat="server" />
<asp:DropDownList ID="ddlCountryCode" runat="server" DataTextField="CountryName" DataValueField="ID" />
</li>
<li id="rowPostalCode" runat="server">
<asp:Literal ID="lblPostalCode" runat="server" />
<asp:TextBox ID="txbPostalCode" runat="server" />
</li>
<li id="rowCity" runat="server">
<asp:Literal ID="lblCity" runat="server" />
<asp:TextBox ID="txbCity" runat="server" />
</li>
<li id="rowRegion" runat="server">
<asp:Literal ID="lblRegion" runat="server" />
<asp:TextBox ID="txbRegion" runat="server" />
</li>
<li id="rowadrRegionID" runat="server">
<asp:Literal ID="lbladrRegionID" runat="server" />
<asp:DropDownList ID="ddladrRegionID" runat="server" DataTextField="RegionName" DataValueField="ID" />
</li>
<li id="rowadrDistrict" runat="server">
<asp:Literal ID="lbladrDistrict" runat="server" />
<asp:TextBox ID="txbadrDistrict" runat="server" />
</li>
<li id="rowadrDistrictID" runat="server">
<asp:Literal ID="lbladrDistrictID" runat="server" />
<asp:DropDownList ID="ddladrDistrictID" runat="server" DataTextField="DistrictName" DataValueField="ID" />
</li>
<asp:Panel ID="pnlContact" runat="server"></asp:Panel>
<div id="ContactTitleLabel" runat="server"></div>
<div id="tblContact" runat="server"></div>
<li id="rowPhone" runat="server">
<asp:Literal ID="lblPhone" runat="server" />
<asp:TextBox ID="txbPhone" runat="server" />
</li>
<li id="rowPhoneCompany" runat="server">
<asp:Literal ID="lblPhoneCompany" runat="server" />
<asp:TextBox ID="txbPhoneCompany" runat="server" />
</li>
<li id="rowadrPhone3" runat="server">
<asp:Literal ID="lbladrPhone3" runat="server" />
<asp:TextBox ID="txbadrPhone3" runat="server" />
</li>
<li id="rowadrPhone4" runat="server">
<asp:Literal ID="lbladrPhone4" runat="server" />
<asp:TextBox ID="txbadrPhone4" runat="server" />
</li>
<li id="rowadrPhone5" runat="server">
<asp:Literal ID="lbladrPhone5" runat="server" />
<asp:TextBox ID="txbadrPhone5" runat="server" />
</li>
<li id="rowMobile" runat="server">
<asp:Literal ID="lblMobile" runat="server" />
<asp:TextBox ID="txbMobile" runat="server" />
</li>
<li id="rowFax" runat="server">
<asp:Literal ID="lblFax" runat="server" />
<asp:TextBox ID="txbFax" runat="server" />
</li>
<li id="rowEmail" runat="server">
<asp:Literal ID="lblEmail" runat="server" />
<asp:TextBox ID="txbEmail" runat="server" />
</li>
<li id="rowadrEmail2" runat="server">
<asp:Literal ID="lbladrEmail2" runat="server" />
<asp:TextBox ID="txbadrEmail2" runat="server" />
</li>
<li id="rowWeb" runat="server">
<asp:Literal ID="lblWeb" runat="server" />
<asp:TextBox ID="txbWeb" runat="server" />
</li>
<li id="rowadrWeb2" runat="server">
<asp:Literal ID="lbladrWeb2" runat="server" />
<asp:TextBox ID="txbadrWeb2" runat="server" />
</li>
<asp:Panel ID="pnlInfo" runat="server"></asp:Panel>
<div id="InfoTitleLabel" runat="server"></div>
<div id="tblInfo" runat="server"></div>
<li id="rowLanguageID" runat="server">
<asp:Literal ID="lblLanguageID" runat="server" />
<asp:DropDownList ID="ddlLanguageID" runat="server" DataTextField="Name" DataValueField="Id" />
</li>
<li id="rowMailFormatID" runat="server">
<asp:Literal ID="lblMailFormatID" runat="server" />
<asp:DropDownList ID="ddlMailFormatID" runat="server" DataTextField="MailFormatName" DataValueField="ID" />
</li>
<li id="rowContactStatus" runat="server">
<asp:Literal ID="lblContactStatus" runat="server" />
<asp:DropDownList ID="ddlContactStatus" runat="server" DataTextField="ContactStatusName" DataValueField="ID" />
</li>
<li id="rowTestRecipient" runat="server">
<asp:Literal ID="lblTestRecipient" runat="server" />
<asp:CheckBox ID="ckbTestRecipient" runat="server" />
</li>
<li id="rowPartner" runat="server">
<asp:Literal ID="lblPartner" runat="server" />
<asp:CheckBox ID="chbPartner" runat="server" />
</li>
<li id="rowadrSupplement1" runat="server">
<asp:Literal ID="lbladrSupplement1" runat="server" />
<asp:TextBox ID="txbadrSupplement1" runat="server" />
</li>
<li id="rowadrSupplement2" runat="server">
<asp:Literal ID="lbladrSupplement2" runat="server" />
<asp:TextBox ID="txbadrSupplement2" runat="server" />
</li>
<li id="rowadrSupplement3" runat="server">
<asp:Literal ID="lbladrSupplement3" runat="server" />
<asp:TextBox ID="txbadrSupplement3" runat="server" />
</li>
<li id="rowadrSupplement4" runat="server">
<asp:Literal ID="lbladrSupplement4" runat="server" />
<asp:TextBox ID="txbadrSupplement4" runat="server" />
</li>
<li id="rowadrSupplement5" runat="server">
<asp:Literal ID="lbladrSupplement5" runat="server" />
<asp:TextBox ID="txbadrSupplement5" runat="server" />
</li>
<li id="rowadrSupplementID1" runat="server">
<asp:Literal ID="lbladrSupplementID1" runat="server" />
<asp:DropDownList ID="ddladrSupplementID1" runat="server" DataTextField="SupplementName" DataValueField="ID" />
</li>
<li id="rowadrSupplementID2" runat="server">
<asp:Literal ID="lbladrSupplementID2" runat="server" />
<asp:DropDownList ID="ddladrSupplementID2" runat="server" DataTextField="SupplementName" DataValueField="ID" />
</li>
<li id="rowadrSupplementID3" runat="server">
<asp:Literal ID="lbladrSupplementID3" runat="server" />
<asp:DropDownList ID="ddladrSupplementID3" runat="server" DataTextField="SupplementName" DataValueField="ID" />
</li>
<li id="rowadrSupplementID4" runat="server">
<asp:Literal ID="lbladrSupplementID4" runat="server" />
<asp:DropDownList ID="ddladrSupplementID4" runat="server" DataTextField="SupplementName" DataValueField="ID" />
</li>
<li id="rowComment" runat="server">
<asp:Literal ID="lblComment" runat="server" />
<asp:TextBox ID="txbComment" runat="server" />
</li>
</asp:View>
<asp:View ID="ViewPart3" runat="server">
<div id="ViewPart3IntroLabel" runat="server"></div>
<div id="ViewPart3CategoriesLabel" runat="server"></div>
<div id="NewLi" runat="server">
<div id="NewCategoriesLabel" runat="server"></div>
<asp:TextBox ID="CategoriesTextBox" runat="server" />
</div>
<asp:Button ID="ViewPart3BackButton" runat="server" OnClick="ViewPart3BackButton_Click" />
<asp:Button ID="ViewPart3NextButton" runat="server" OnClick="ViewPart3NextButton_Click" />
<asp:Label ID="SearchMessageLabel" runat="server" />
<asp:GridView ID="PeopleGrid" runat="server" OnPageIndexChanging="PeopleGrid_PageIndexChanging" AutoGenerateColumns="false" AllowPaging="true"><Columns><asp:BoundField DataField="surname" /><asp:BoundField DataField="firstname" /><asp:BoundField DataField="city" /><asp:BoundField DataField="email" /><asp:BoundField DataField="contact_id" /></Columns></asp:GridView>
<asp:GridView ID="CompaniesGrid" runat="server" OnPageIndexChanging="CompaniesGrid_PageIndexChanging" OnRowDataBound="CompaniesGrid_RowDataBound" AutoGenerateColumns="false" AllowPaging="true"><Columns><asp:BoundField DataField="company" /><asp:BoundField DataField="address_1" /><asp:BoundField DataField="city" /><asp:BoundField DataField="contact_id" /></Columns></asp:GridView>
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
