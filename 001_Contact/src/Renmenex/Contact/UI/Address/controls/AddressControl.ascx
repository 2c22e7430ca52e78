<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.AddressControl" %>
<asp:HyperLink ID="bag_interests" runat="server" />
<asp:ImageButton ID="ImageButton1" runat="server" />
<div id="tblPerson" runat="server"></div>
<div id="tblEmployee" runat="server"></div>
<div id="addrowComment" runat="server"></div>
<div id="rowadrSupplementID5" runat="server"></div>
<script type="text/javascript">
// the fields of the postcode lookup (PLZLookup, __HidePlzSelect in ../js/cu.js)
var PlzFieldID = '<%= PlzFieldID %>', CityFieldID = '<%= CityFieldID %>', CountryFieldID = '<%= ddlCountryCode.ClientID %>', PlzSelectID = '<%= plzselect.ClientID %>';
// the address shown to the clipboard, a line each: company, salutation and name, address lines, postcode and city
// (each literal reads its field, or is "" where the form hides it; none is set before a contact is shown)
function CopyAddressToClipBoard() {
    var salutation = function () { return <asp:Literal ID="SalutationScriptLiteral" runat="server" /> }() || '';
    var surName = function () { return <asp:Literal ID="SurNameScriptLiteral" runat="server" /> }() || '';
    var firstName = function () { return <asp:Literal ID="FirstNameScriptLiteral" runat="server" /> }() || '';
    var company = function () { return <asp:Literal ID="CompanyScriptLiteral" runat="server" /> }() || '';
    var address1 = function () { return <asp:Literal ID="Address1ScriptLiteral" runat="server" /> }() || '';
    var address2 = function () { return <asp:Literal ID="Address2ScriptLiteral" runat="server" /> }() || '';
    var plz = function () { return <asp:Literal ID="PLZScriptLiteral" runat="server" /> }() || '';
    var city = function () { return <asp:Literal ID="CityScriptLiteral" runat="server" /> }() || '';
    var lines = [company, salutation + ' ' + firstName + ' ' + surName, address1, address2, plz + ' ' + city], text = '';
    for (var i = 0; i < lines.length; i++) {
        var line = lines[i].trim();
        if (line != '') text += (text == '' ? '' : '#n') + line;
    }
    CopyToClipboard(text);
}
</script>
<asp:ImageButton ID="SearchButton" runat="server" />
<button id="ConfirmContactButton" runat="server" type="button"></button>
<button id="RejectContactButton" runat="server" type="button"></button>
<script type="text/javascript">function opencontactworkflowwindow(objid, contactid, eventname) { window.open('contactworkflow.aspx?objid=' + objid + '&contactid=' + contactid + '&eventname=' + eventname, 'contactworkflow', 'width=600,height=400'); }</script>
<asp:ImageButton ID="imbPersonTypeA" runat="server" />
<asp:ImageButton ID="imbPersonTypeB" runat="server" />
<asp:ImageButton ID="imbCompanyTypeB" runat="server" />
<asp:ImageButton ID="imbCompanyTypeA" runat="server" />
<asp:TextBox ID="txbContactType" runat="server" />
<asp:Label ID="lblMsgInfo" runat="server" /> <%= editLink %>
<asp:Label ID="lblMsgText" runat="server" />
<asp:ValidationSummary ID="ValidationSummary1" runat="server" />
<asp:Panel ID="pnlPerson" runat="server"></asp:Panel>
<div id="PersonTitleLabel" runat="server"></div>
<asp:HyperLink ID="CopyAddressButton" runat="server"><asp:Image ID="CopyAddressImage" runat="server" /></asp:HyperLink>
<asp:HyperLink ID="MailButton" runat="server"><asp:Image ID="MailImage" runat="server" /></asp:HyperLink>
<asp:HyperLink ID="WebButton" runat="server"><asp:Image ID="WebImage" runat="server" /></asp:HyperLink>
<asp:Literal ID="ltrPersonalFields" runat="server" />
<asp:Panel ID="pnlAddress" runat="server"></asp:Panel>
<div id="AddressTitleLabel" runat="server"></div>
<div id="tblAddress" runat="server"></div>
<asp:Literal ID="ltrAddressFields" runat="server" />
<asp:Panel ID="pnlContact" runat="server"></asp:Panel>
<div id="ContactTitleLabel" runat="server"></div>
<div id="tblContact" runat="server"></div>
<asp:Literal ID="ltrContact" runat="server" />
<asp:Panel ID="pnlInfo" runat="server"></asp:Panel>
<div id="InfoTitleLabel" runat="server"></div>
<div id="tblInfo" runat="server"></div>
<asp:Literal ID="ltrInfo" runat="server" />
<asp:Panel ID="pnlEmployee" runat="server"></asp:Panel>
<div id="EmployeeTitleLabel" runat="server"></div>
<asp:GridView ID="EmployeeGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="EmployeeGrid_SelectedIndexChanged" OnRowDataBound="EmployeeGrid_RowDataBound"><Columns><asp:BoundField DataField="ContactID" /><asp:BoundField DataField="SurName" /><asp:TemplateField><ItemTemplate><asp:Image ID="CopyRelationImage" runat="server" /></ItemTemplate></asp:TemplateField><asp:CommandField ShowSelectButton="true" /></Columns></asp:GridView>
<asp:Button ID="EmployeeNewButton" runat="server" OnClick="EmployeeNewButton_Click" CausesValidation="false" />
<asp:Button ID="RelationButton" runat="server" OnClick="RelationButton_Click" CausesValidation="false" />
<asp:Button ID="RemoveButton" runat="server" OnClick="RemoveButton_Click" CausesValidation="false" />
<asp:Panel ID="pnlSubcompany" runat="server"></asp:Panel>
<div id="SubcompanyTitleLabel" runat="server"></div>
<asp:GridView ID="SubcompanyGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="SubcompanyGrid_SelectedIndexChanged" OnRowDeleting="SubcompanyGrid_RowDeleting"><Columns><asp:BoundField DataField="ContactID" /><asp:BoundField DataField="Company" /><asp:CommandField ShowSelectButton="true" /><asp:CommandField ShowDeleteButton="true" /></Columns></asp:GridView>
<asp:Button ID="SubcompanyNewButton" runat="server" OnClick="SubcompanyNewButton_Click" CausesValidation="false" />
<asp:Panel ID="pnlParentcompany" runat="server"></asp:Panel>
<div id="ParentcompanyTitleLabel" runat="server"></div>
<asp:GridView ID="ParentCompanyGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="ParentCompanyGrid_SelectedIndexChanged"><Columns><asp:BoundField DataField="ContactID" /><asp:BoundField DataField="Company" /><asp:CommandField ShowSelectButton="true" /></Columns></asp:GridView>
<asp:Panel ID="pnlCompany" runat="server"></asp:Panel>
<div id="EmployerTitleLabel" runat="server"></div>
<asp:GridView ID="EmployerGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="EmployerGrid_SelectedIndexChanged"><Columns><asp:BoundField DataField="ContactID" /><asp:BoundField DataField="Company" /><asp:CommandField ShowSelectButton="true" /></Columns></asp:GridView>
<asp:Button ID="EmployerNewButton" runat="server" OnClick="EmployerNewButton_Click" CausesValidation="false" />
<asp:Button ID="butSave" runat="server" OnClick="savefields" />
<asp:Button ID="butNew" runat="server" CausesValidation="false" />
<asp:Button ID="butClear" runat="server" CausesValidation="false" />
<asp:Button ID="butDelete" runat="server" OnClick="Delete_Click" CausesValidation="false" />
<asp:Button ID="butSearch" runat="server" OnClick="search" CausesValidation="false" />
<asp:Label ID="Labeltest" runat="server" />
<asp:Panel ID="SearchPanel" runat="server" Visible="false">
<div id="SearchTitleLabel" runat="server"></div>
<asp:ImageButton ID="SearchCloseImageButton" runat="server" />
<asp:Label ID="PeopleLabel" runat="server" />
<asp:GridView ID="PeopleGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" OnPageIndexChanging="PeopleGrid_PageIndexChanging" OnPreRender="PeopleGrid_PreRender"><Columns><asp:HyperLinkField DataTextField="contact_id" DataNavigateUrlFields="contact_id" DataNavigateUrlFormatString="../address.aspx?ContactID={0}" /><asp:BoundField DataField="username" /><asp:BoundField DataField="surname" /><asp:BoundField DataField="firstname" /><asp:BoundField DataField="company" /><asp:BoundField DataField="city" /><asp:BoundField DataField="email" /></Columns></asp:GridView>
<asp:Label ID="CompanyLabel" runat="server" />
<asp:GridView ID="CompaniesGrid" runat="server" AutoGenerateColumns="false" AllowPaging="true" PageSize="20" OnSelectedIndexChanging="CompaniesGrid_SelectedIndexChanging" OnRowDataBound="CompaniesGrid_RowDataBound" OnPageIndexChanging="CompaniesGrid_PageIndexChanging"><Columns><asp:BoundField DataField="contact_id" /><asp:BoundField DataField="company" /><asp:BoundField DataField="address_1" /><asp:BoundField DataField="city" /><asp:CommandField ShowSelectButton="true" /></Columns></asp:GridView>
<asp:Button ID="SearchCancelButton" runat="server" OnClick="SearchCancelButton_Click" CausesValidation="false" />
</asp:Panel>
<asp:Panel ID="RelationPanel" runat="server" Visible="false">
<div id="RelationTitleLabel" runat="server"></div>
<asp:ImageButton ID="RelationCloseImageButton" runat="server" />
<div id="RelationTextLabel" runat="server"></div>
<div id="RelationContactIDLabel" runat="server"></div>
<asp:TextBox ID="RelationContactIDTextBox" runat="server" />
<div id="RelationSurNameLabel" runat="server"></div>
<asp:TextBox ID="RelationSurNameTextBox" runat="server" />
<div id="RelationFirstNameLabel" runat="server"></div>
<asp:TextBox ID="RelationFirstNameTextBox" runat="server" />
<div id="RelationEmailLabel" runat="server"></div>
<asp:TextBox ID="RelationEmailTextBox" runat="server" />
<asp:Button ID="RelationSearchButton" runat="server" OnClick="RelationSearchButton_Click" CausesValidation="false" />
<asp:Button ID="RelationCancelButton" runat="server" OnClick="RelationCancelButton_Click" CausesValidation="false" />
<asp:GridView ID="RelationGrid" runat="server" AutoGenerateColumns="false" OnSelectedIndexChanged="RelationGrid_SelectedIndexChanged"><Columns><asp:BoundField DataField="SurName" /><asp:BoundField DataField="FirstName" /><asp:BoundField DataField="Email" /><asp:BoundField DataField="City" /><asp:CommandField ShowSelectButton="true" /></Columns></asp:GridView>
</asp:Panel>
<asp:Panel ID="RemovePanel" runat="server">
<div id="RemoveTitleLabel" runat="server"></div>
<asp:ImageButton ID="RemoveCloseImageButton" runat="server" />
<div id="RemoveTextLabel" runat="server"></div>
<asp:Button ID="RemoveCancelButton" runat="server" OnClick="RemoveCancelButton_Click" CausesValidation="false" />
<asp:GridView ID="RemoveGrid" runat="server" AutoGenerateColumns="false" OnRowDeleting="RemoveGrid_RowDeleting"><Columns><asp:BoundField DataField="SurName" /><asp:BoundField DataField="FirstName" /><asp:BoundField DataField="Email" /><asp:BoundField DataField="City" /><asp:CommandField ShowDeleteButton="true" /></Columns></asp:GridView>
</asp:Panel>
<asp:Panel ID="DeletePanel" runat="server">
<div id="DeleteTitleLabel" runat="server"></div>
<asp:ImageButton ID="DeleteCloseImageButton" runat="server" />
<div id="DeleteTextLabel" runat="server"></div>
<asp:Button ID="DeleteDeleteButton" runat="server" OnClick="DeleteDeleteButton_Click" CausesValidation="false" />
<asp:Button ID="DeleteCancelButton" runat="server" OnClick="DeleteCancelButton_Click" CausesValidation="false" />
</asp:Panel>
<div id="rowCompany" runat="server"></div>
<asp:Literal ID="lblCompany" runat="server" />
<asp:RequiredFieldValidator ID="rfvCompany" runat="server" ControlToValidate="txbCompany" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbCompany" runat="server" />
<asp:ImageButton ID="imbCompany" runat="server" />
<div id="rowSalutationID" runat="server"></div>
<asp:Literal ID="lblSalutationID" runat="server" />
<asp:RangeValidator ID="rvaSalutationID" runat="server" ControlToValidate="ddlSalutationID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlSalutationID" runat="server" DataTextField="SalutationSingular" DataValueField="ID" />
<div id="rowFamiliarSalutation" runat="server"></div>
<asp:Literal ID="lblFamiliarSalutation" runat="server" />
<asp:CheckBox ID="ckbFamiliarSalutation" runat="server" />
<div id="rowTrackingConfirmation" runat="server"></div>
<asp:Literal ID="lblTrackingConfirmation" runat="server" />
<asp:CheckBox ID="ckbTrackingConfirmation" runat="server" />
<div id="rowSalutationLongID" runat="server"></div>
<asp:Literal ID="lblSalutationLongID" runat="server" />
<asp:RangeValidator ID="rvaSalutationLongID" runat="server" ControlToValidate="ddlSalutationLongID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlSalutationLongID" runat="server" DataTextField="SalutationLongSingular" DataValueField="ID" />
<div id="rowTitleID" runat="server"></div>
<asp:Literal ID="lblTitleID" runat="server" />
<asp:RangeValidator ID="rvaTitleID" runat="server" ControlToValidate="ddlTitleID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlTitleID" runat="server" DataTextField="Titlename" DataValueField="ID" />
<div id="rowSurName" runat="server"></div>
<asp:Literal ID="lblSurName" runat="server" />
<asp:RequiredFieldValidator ID="rfvSurName" runat="server" ControlToValidate="txbSurName" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbSurName" runat="server" />
<asp:ImageButton ID="imbSurName" runat="server" />
<div id="rowFirstName" runat="server"></div>
<asp:Literal ID="lblFirstName" runat="server" />
<asp:RequiredFieldValidator ID="rfvFirstName" runat="server" ControlToValidate="txbFirstName" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbFirstName" runat="server" />
<asp:ImageButton ID="imbFirstName" runat="server" />
<div id="rowadrMiddleName" runat="server"></div>
<asp:Literal ID="lbladrMiddleName" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrMiddleName" runat="server" ControlToValidate="txbadrMiddleName" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrMiddleName" runat="server" />
<div id="rowPositionID" runat="server"></div>
<asp:Literal ID="lblPositionID" runat="server" />
<asp:RangeValidator ID="rvaPositionID" runat="server" ControlToValidate="ddlPositionID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlPositionID" runat="server" DataTextField="Positionname" DataValueField="ID" />
<div id="rowadrJob_position" runat="server"></div>
<asp:Literal ID="lbladrJob_position" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrJob_position" runat="server" ControlToValidate="txbadrJob_position" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrJob_position" runat="server" />
<div id="rowJobID" runat="server"></div>
<asp:Literal ID="lbljobID" runat="server" />
<asp:RangeValidator ID="rvaJobID" runat="server" ControlToValidate="ddlJobID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlJobID" runat="server" DataTextField="Jobname" DataValueField="ID" />
<div id="rowadrJob" runat="server"></div>
<asp:Literal ID="lbladrJob" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrJob" runat="server" ControlToValidate="txbadrJob" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrJob" runat="server" />
<div id="rowBranchID" runat="server"></div>
<asp:Literal ID="lblBranchID" runat="server" />
<asp:RangeValidator ID="rvaBranchID" runat="server" ControlToValidate="ddlBranchID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlBranchID" runat="server" DataTextField="Branchname" DataValueField="ID" />
<div id="rowadrBranch" runat="server"></div>
<asp:Literal ID="lbladrBranch" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrBranch" runat="server" ControlToValidate="txbadrBranch" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrBranch" runat="server" />
<div id="rowEmployeeID" runat="server"></div>
<asp:Literal ID="lblEmployeeID" runat="server" />
<asp:RangeValidator ID="rvaEmployeeID" runat="server" ControlToValidate="ddlEmployeeID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlEmployeeID" runat="server" DataTextField="Employees" DataValueField="ID" />
<div id="rowadrEmployee" runat="server"></div>
<asp:Literal ID="lbladrEmployee" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrEmployee" runat="server" ControlToValidate="txbadrEmployee" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrEmployee" runat="server" />
<div id="rowDepartementID" runat="server"></div>
<asp:Literal ID="lblDepartementID" runat="server" />
<asp:RangeValidator ID="rvaDepartementID" runat="server" ControlToValidate="ddlDepartementID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlDepartementID" runat="server" DataTextField="DepartmentName" DataValueField="ID" />
<div id="rowadrDepartement" runat="server"></div>
<asp:Literal ID="lbladrDepartement" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrDepartement" runat="server" ControlToValidate="txbadrDepartement" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrDepartement" runat="server" />
<div id="rowDateOfBirth" runat="server"></div>
<asp:Literal ID="lblDateOfBirth" runat="server" />
<asp:RequiredFieldValidator ID="rfvDateOfBirth" runat="server" ControlToValidate="txbDateOfBirth" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbDateOfBirth" runat="server" />
<div id="rowCompanyFormation" runat="server"></div>
<asp:Literal ID="lblCompanyFormation" runat="server" />
<asp:RequiredFieldValidator ID="rfvCompanyFormation" runat="server" ControlToValidate="txbCompanyFormation" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbCompanyFormation" runat="server" />
<div id="rowSexID" runat="server"></div>
<asp:Literal ID="lblSexID" runat="server" />
<asp:RangeValidator ID="rvaSexID" runat="server" ControlToValidate="ddlSexID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlSexID" runat="server" DataTextField="SexName" DataValueField="ID" />
<div id="rowMaritalStatusID" runat="server"></div>
<asp:Literal ID="lblMaritalStatusID" runat="server" />
<asp:RangeValidator ID="rvaMaritalStatusID" runat="server" ControlToValidate="ddlMaritalStatusID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlMaritalStatusID" runat="server" DataTextField="MaritalStatusName" DataValueField="ID" />
<div id="rowInvestorTypeID" runat="server"></div>
<asp:Literal ID="lblInvestorTypeID" runat="server" />
<asp:RangeValidator ID="ravInvestorTypeID" runat="server" ControlToValidate="ddlInvestorType" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlInvestorType" runat="server" />
<div id="rowadrInvestorType" runat="server"></div>
<asp:Literal ID="lbladrInvestorType" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrInvestorType" runat="server" ControlToValidate="txbadrInvestorType" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrInvestorType" runat="server" />
<div id="rowAddress1" runat="server"></div>
<asp:Literal ID="lblAddress1" runat="server" />
<asp:RequiredFieldValidator ID="rfvAddress1" runat="server" ControlToValidate="txbAddress1" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbAddress1" runat="server" />
<asp:ImageButton ID="imbAddress1" runat="server" />
<div id="rowAddress2" runat="server"></div>
<asp:Literal ID="lblAddress2" runat="server" />
<asp:RequiredFieldValidator ID="rfvAddress2" runat="server" ControlToValidate="txbAddress2" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbAddress2" runat="server" />
<div id="rowPostBox" runat="server"></div>
<asp:Literal ID="lblPostBox" runat="server" />
<asp:RequiredFieldValidator ID="rfvPostBox" runat="server" ControlToValidate="txbPostBox" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbPostBox" runat="server" />
<div id="rowCountryCode" runat="server"></div>
<asp:Literal ID="lblCountryCode" runat="server" />
<asp:RangeValidator ID="rvaCountryCode" runat="server" ControlToValidate="ddlCountryCode" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlCountryCode" runat="server" DataTextField="CountryName" DataValueField="ID" />
<asp:ImageButton ID="imbCountryCode" runat="server" />
<div id="rowPostalCode" runat="server"></div>
<asp:Literal ID="lblPostalCode" runat="server" />
<asp:RequiredFieldValidator ID="rfvPostalCode" runat="server" ControlToValidate="txbPostalCode" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbPostalCode" runat="server" />
<div id="rowCity" runat="server"></div>
<asp:Literal ID="lblCity" runat="server" />
<asp:RequiredFieldValidator ID="rfvCity" runat="server" ControlToValidate="txbCity" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbCity" runat="server" />
<select id="plzselect" runat="server" style="display:none"></select>
<asp:ImageButton ID="imbCity" runat="server" />
<div id="rowRegion" runat="server"></div>
<asp:Literal ID="lblRegion" runat="server" />
<asp:RequiredFieldValidator ID="rfvRegion" runat="server" ControlToValidate="txbRegion" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbRegion" runat="server" />
<div id="rowadrRegionID" runat="server"></div>
<asp:Literal ID="lbladrRegionID" runat="server" />
<asp:RangeValidator ID="rvaadrRegionID" runat="server" ControlToValidate="ddladrRegionID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddladrRegionID" runat="server" DataTextField="RegionName" DataValueField="ID" />
<div id="rowadrDistrict" runat="server"></div>
<asp:Literal ID="lbladrDistrict" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrDistrict" runat="server" ControlToValidate="txbadrDistrict" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrDistrict" runat="server" />
<div id="rowadrDistrictID" runat="server"></div>
<asp:Literal ID="lbladrDistrictID" runat="server" />
<asp:RangeValidator ID="rvaadrDistrictID" runat="server" ControlToValidate="ddladrDistrictID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddladrDistrictID" runat="server" DataTextField="DistrictName" DataValueField="ID" />
<div id="rowPhone" runat="server"></div>
<asp:Literal ID="lblPhone" runat="server" />
<asp:RequiredFieldValidator ID="rfvPhone" runat="server" ControlToValidate="txbPhone" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbPhone" runat="server" />
<asp:ImageButton ID="imbPhone" runat="server" />
<div id="rowPhoneCompany" runat="server"></div>
<asp:Literal ID="lblPhoneCompany" runat="server" />
<asp:RequiredFieldValidator ID="rfvPhoneCompany" runat="server" ControlToValidate="txbPhoneCompany" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbPhoneCompany" runat="server" />
<asp:ImageButton ID="imbPhoneCompany" runat="server" />
<div id="rowadrPhone3" runat="server"></div>
<asp:Literal ID="lbladrPhone3" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrPhone3" runat="server" ControlToValidate="txbadrPhone3" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrPhone3" runat="server" />
<asp:ImageButton ID="imbPhone3" runat="server" />
<div id="rowadrPhone4" runat="server"></div>
<asp:Literal ID="lbladrPhone4" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrPhone4" runat="server" ControlToValidate="txbadrPhone4" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrPhone4" runat="server" />
<asp:ImageButton ID="imbPhone4" runat="server" />
<div id="rowadrPhone5" runat="server"></div>
<asp:Literal ID="lbladrPhone5" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrPhone5" runat="server" ControlToValidate="txbadrPhone5" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrPhone5" runat="server" />
<asp:ImageButton ID="imbPhone2" runat="server" />
<div id="rowMobile" runat="server"></div>
<asp:Literal ID="lblMobile" runat="server" />
<asp:RequiredFieldValidator ID="rfvMobile" runat="server" ControlToValidate="txbMobile" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbMobile" runat="server" />
<asp:ImageButton ID="imbMobile" runat="server" />
<div id="rowFax" runat="server"></div>
<asp:Literal ID="lblFax" runat="server" />
<asp:RequiredFieldValidator ID="rfvFax" runat="server" ControlToValidate="txbFax" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbFax" runat="server" />
<div id="rowEmail" runat="server"></div>
<asp:Literal ID="lblEmail" runat="server" />
<asp:RequiredFieldValidator ID="rfvEmail" runat="server" ControlToValidate="txbEmail" Display="Dynamic" Enabled="false" />
<asp:RegularExpressionValidator ID="rxvEmail" runat="server" ControlToValidate="txbEmail" Display="Dynamic" ValidationExpression="^[^@\s]+@[^@\s]+\.[^@\s]+$" />
<asp:TextBox ID="txbEmail" runat="server" />
<asp:ImageButton ID="imbEmail" runat="server" /> <%= mailto %>
<div id="rowadrEmail2" runat="server"></div>
<asp:Literal ID="lbladrEmail2" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrEmail2" runat="server" ControlToValidate="txbadrEmail2" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrEmail2" runat="server" />
<div id="rowWeb" runat="server"></div>
<asp:Literal ID="lblWeb" runat="server" />
<asp:RequiredFieldValidator ID="rfvWeb" runat="server" ControlToValidate="txbWeb" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbWeb" runat="server" />
<asp:ImageButton ID="imbWeb" runat="server" /> <%= webto %>
<div id="rowadrWeb2" runat="server"></div>
<asp:Literal ID="lbladrWeb2" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrWeb2" runat="server" ControlToValidate="txbadrWeb2" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrWeb2" runat="server" />
<asp:ImageButton ID="imbWeb2" runat="server" />
<div id="rowContactID" runat="server"></div>
<asp:Literal ID="lblContactID" runat="server" />
<asp:Label ID="addlblContactID" runat="server" />
<asp:TextBox ID="txbContactID" runat="server" />
<asp:ImageButton ID="imbContactID" runat="server" />
<div id="rowPassword" runat="server"></div>
<asp:Literal ID="lblPassword" runat="server" />
<asp:RequiredFieldValidator ID="rfvPassword" runat="server" ControlToValidate="txbPassword" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbPassword" runat="server" />
<div id="rowUsername" runat="server"></div>
<asp:Literal ID="lblUsername" runat="server" />
<asp:RequiredFieldValidator ID="rfvUsername" runat="server" ControlToValidate="txbUsername" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbUsername" runat="server" />
<asp:ImageButton ID="imbContactUsername" runat="server" />
<div id="rowLanguageID" runat="server"></div>
<asp:Literal ID="lblLanguageID" runat="server" />
<asp:RangeValidator ID="rvaLanguageID" runat="server" ControlToValidate="ddlLanguageID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlLanguageID" runat="server" DataTextField="Name" DataValueField="Id" />
<div id="rowMailFormatID" runat="server"></div>
<asp:Literal ID="lblMailFormatID" runat="server" />
<asp:RangeValidator ID="rvaMailFormatID" runat="server" ControlToValidate="ddlMailFormatID" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlMailFormatID" runat="server" DataTextField="MailFormatName" DataValueField="ID" />
<div id="rowContactStatus" runat="server"></div>
<asp:Literal ID="lblContactStatus" runat="server" />
<asp:RangeValidator ID="rvaContactStatus" runat="server" ControlToValidate="ddlContactStatus" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddlContactStatus" runat="server" DataTextField="ContactStatusName" DataValueField="ID" />
<asp:ImageButton ID="imbContactStatus" runat="server" />
<div id="rowFormExtAccess" runat="server"></div>
<asp:Literal ID="lblFormExtAccess" runat="server" />
<asp:DropDownList ID="ddlFormExtAccess" runat="server" />
<div id="rowHashValue" runat="server"></div>
<asp:Literal ID="lblHashValue" runat="server" />
<asp:TextBox ID="txHashValue" runat="server" />
<div id="rowContactInfoURL" runat="server"></div>
<asp:Literal ID="lblContactInfoURL" runat="server" />
<asp:TextBox ID="txContactInfoURL" runat="server" />
<div id="rowContactInfoShortURL" runat="server"></div>
<asp:Literal ID="lblContactInfoShortURL" runat="server" />
<asp:TextBox ID="txContactInfoShortURL" runat="server" />
<div id="rowBounceCounter" runat="server"></div>
<asp:Literal ID="lblBounceCounter" runat="server" />
<asp:Label ID="addlblBounceCounter" runat="server" />
<div id="rowLastUserID" runat="server"></div>
<asp:Literal ID="lblLastUserID" runat="server" />
<asp:Label ID="addlblLastUserID" runat="server" />
<div id="rowSubscriberDate" runat="server"></div>
<asp:Literal ID="lblSubscriberDate" runat="server" />
<asp:Label ID="addlblSubscriberDate" runat="server" />
<div id="rowLastUserDate" runat="server"></div>
<asp:Literal ID="lblLastUserDate" runat="server" />
<asp:Label ID="addlblLastUserDate" runat="server" />
<div id="rowSource" runat="server"></div>
<asp:Literal ID="lblSource" runat="server" />
<asp:Label ID="addlblSource" runat="server" />
<div id="rowTestRecipient" runat="server">
<asp:Literal ID="lblTestRecipient" runat="server" />
<asp:CheckBox ID="ckbTestRecipient" runat="server" />
</div>
<div id="rowPartner" runat="server"></div>
<asp:Literal ID="lblPartner" runat="server" />
<asp:CheckBox ID="chbPartner" runat="server" />
<div id="rowadrSupplement1" runat="server"></div>
<asp:Literal ID="lbladrSupplement1" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrSupplement1" runat="server" ControlToValidate="txbadrSupplement1" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrSupplement1" runat="server" />
<asp:ImageButton ID="imgSupplement1" runat="server" />
<div id="rowadrSupplement2" runat="server"></div>
<asp:Literal ID="lbladrSupplement2" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrSupplement2" runat="server" ControlToValidate="txbadrSupplement2" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrSupplement2" runat="server" />
<asp:ImageButton ID="imgSupplement2" runat="server" />
<div id="rowadrSupplement3" runat="server"></div>
<asp:Literal ID="lbladrSupplement3" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrSupplement3" runat="server" ControlToValidate="txbadrSupplement3" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrSupplement3" runat="server" />
<asp:ImageButton ID="imgSupplement3" runat="server" />
<div id="rowadrSupplement4" runat="server"></div>
<asp:Literal ID="lbladrSupplement4" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrSupplement4" runat="server" ControlToValidate="txbadrSupplement4" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrSupplement4" runat="server" />
<asp:ImageButton ID="imgSupplement4" runat="server" />
<div id="rowadrSupplement5" runat="server"></div>
<asp:Literal ID="lbladrSupplement5" runat="server" />
<asp:RequiredFieldValidator ID="rfvadrSupplement5" runat="server" ControlToValidate="txbadrSupplement5" Display="Dynamic" Enabled="false" />
<asp:TextBox ID="txbadrSupplement5" runat="server" />
<asp:ImageButton ID="imgSupplement5" runat="server" />
<div id="rowadrSupplementID1" runat="server"></div>
<asp:Literal ID="lbladrSupplementID1" runat="server" />
<asp:RangeValidator ID="rvadrSupplementID1" runat="server" ControlToValidate="ddladrSupplementID1" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddladrSupplementID1" runat="server" DataTextField="SupplementName" DataValueField="ID" />
<div id="rowadrSupplementID2" runat="server"></div>
<asp:Literal ID="lbladrSupplementID2" runat="server" />
<asp:RangeValidator ID="rvadrSupplementID2" runat="server" ControlToValidate="ddladrSupplementID2" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddladrSupplementID2" runat="server" DataTextField="SupplementName" DataValueField="ID" />
<div id="rowadrSupplementID3" runat="server"></div>
<asp:Literal ID="lbladrSupplementID3" runat="server" />
<asp:RangeValidator ID="rvadrSupplementID3" runat="server" ControlToValidate="ddladrSupplementID3" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddladrSupplementID3" runat="server" DataTextField="SupplementName" DataValueField="ID" />
<div id="rowadrSupplementID4" runat="server"></div>
<asp:Literal ID="lbladrSupplementID4" runat="server" />
<asp:RangeValidator ID="rvadrSupplementID4" runat="server" ControlToValidate="ddladrSupplementID4" Display="Dynamic" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Enabled="false" />
<asp:DropDownList ID="ddladrSupplementID4" runat="server" DataTextField="SupplementName" DataValueField="ID" />
<div id="rowComment" runat="server"></div>
<asp:Literal ID="lblComment" runat="server" />
<asp:TextBox ID="txbComment" runat="server" />
