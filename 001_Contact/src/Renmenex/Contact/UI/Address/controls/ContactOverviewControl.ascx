<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.Contact.UI.Address.controls.ContactOverviewControl" %>
<asp:HyperLink ID="bag_interests" runat="server" />
<asp:ImageButton ID="ImageButton1" runat="server" />
<div id="tblPerson" runat="server"></div>
<div id="tblEmployee" runat="server"></div>
<div id="addrowComment" runat="server"></div>
<li id="rowadrSupplementID5" runat="server">
</li>
<select id="plzselect" runat="server" style="display:none"></select>
<script type="text/javascript">
// the fields of the postcode lookup (PLZLookup, __HidePlzSelect in ../js/cu.js)
var PlzFieldID = '<%= PlzFieldID %>', CityFieldID = '<%= CityFieldID %>', CountryFieldID = '<%= ddlCountryCode.ClientID %>', PlzSelectID = '<%= plzselect.ClientID %>';
</script>
<div id="pnlPersonal" runat="server">
<div id="tlPersonal" runat="server"></div>
<ul id="lstPersonal" runat="server">
<li id="rowCompany" runat="server">
<asp:Literal ID="lblCompany" runat="server" />
<asp:Label ID="txbCompany" runat="server" />
</li>
<li id="rowSalutationID" runat="server">
<asp:Literal ID="lblSalutationID" runat="server" />
<asp:DropDownList ID="ddlSalutationID" runat="server" DataTextField="SalutationSingular" DataValueField="ID" />
</li>
<li id="rowSalutationLongID" runat="server">
<asp:Literal ID="lblSalutationLongID" runat="server" />
<asp:DropDownList ID="ddlSalutationLongID" runat="server" DataTextField="SalutationLongSingular" DataValueField="ID" />
</li>
<li id="rowTitleID" runat="server">
<asp:Literal ID="lblTitleID" runat="server" />
<asp:DropDownList ID="ddlTitleID" runat="server" DataTextField="Titlename" DataValueField="ID" />
</li>
<li id="rowSurName" runat="server">
<asp:Literal ID="lblSurName" runat="server" />
<asp:Label ID="txbSurName" runat="server" />
</li>
<li id="rowFirstName" runat="server">
<asp:Literal ID="lblFirstName" runat="server" />
<asp:Label ID="txbFirstName" runat="server" />
</li>
<li id="rowadrMiddleName" runat="server">
<asp:Literal ID="lbladrMiddleName" runat="server" />
<asp:Label ID="txbadrMiddleName" runat="server" />
</li>
<li id="rowPositionID" runat="server">
<asp:Literal ID="lblPositionID" runat="server" />
<asp:DropDownList ID="ddlPositionID" runat="server" DataTextField="Positionname" DataValueField="ID" />
</li>
<li id="rowadrJob_position" runat="server">
<asp:Literal ID="lbladrJob_position" runat="server" />
<asp:Label ID="txbadrJob_position" runat="server" />
</li>
<li id="rowJobID" runat="server">
<asp:Literal ID="lbljobID" runat="server" />
<asp:DropDownList ID="ddlJobID" runat="server" DataTextField="Jobname" DataValueField="ID" />
</li>
<li id="rowadrJob" runat="server">
<asp:Literal ID="lbladrJob" runat="server" />
<asp:Label ID="txbadrJob" runat="server" />
</li>
<li id="rowBranchID" runat="server">
<asp:Literal ID="lblBranchID" runat="server" />
<asp:DropDownList ID="ddlBranchID" runat="server" DataTextField="Branchname" DataValueField="ID" />
</li>
<li id="rowadrBranch" runat="server">
<asp:Literal ID="lbladrBranch" runat="server" />
<asp:Label ID="txbadrBranch" runat="server" />
</li>
<li id="rowEmployeeID" runat="server">
<asp:Literal ID="lblEmployeeID" runat="server" />
<asp:DropDownList ID="ddlEmployeeID" runat="server" DataTextField="Employees" DataValueField="ID" />
</li>
<li id="rowadrEmployee" runat="server">
<asp:Literal ID="lbladrEmployee" runat="server" />
<asp:Label ID="txbadrEmployee" runat="server" />
</li>
<li id="rowDepartementID" runat="server">
<asp:Literal ID="lblDepartementID" runat="server" />
<asp:DropDownList ID="ddlDepartementID" runat="server" DataTextField="DepartmentName" DataValueField="ID" />
</li>
<li id="rowadrDepartement" runat="server">
<asp:Literal ID="lbladrDepartement" runat="server" />
<asp:Label ID="txbadrDepartement" runat="server" />
</li>
<li id="rowDateOfBirth" runat="server">
<asp:Literal ID="lblDateOfBirth" runat="server" />
<asp:Label ID="txbDateOfBirth" runat="server" />
</li>
<li id="rowCompanyFormation" runat="server">
<asp:Literal ID="lblCompanyFormation" runat="server" />
<asp:Label ID="txbCompanyFormation" runat="server" />
</li>
<li id="rowSexID" runat="server">
<asp:Literal ID="lblSexID" runat="server" />
<asp:DropDownList ID="ddlSexID" runat="server" DataTextField="SexName" DataValueField="ID" />
</li>
<li id="rowMaritalStatusID" runat="server">
<asp:Literal ID="lblMaritalStatusID" runat="server" />
<asp:DropDownList ID="ddlMaritalStatusID" runat="server" DataTextField="MaritalStatusName" DataValueField="ID" />
</li>
<li id="rowInvestorTypeID" runat="server">
<asp:Literal ID="lblInvestorTypeID" runat="server" />
<asp:DropDownList ID="ddlInvestorType" runat="server" />
</li>
<li id="rowadrInvestorType" runat="server">
<asp:Literal ID="lbladrInvestorType" runat="server" />
<asp:Label ID="txbadrInvestorType" runat="server" />
</li>
</ul>
</div>
<div id="pnlAddress" runat="server">
<div id="tlAddress" runat="server"></div>
<ul id="lstAddress" runat="server">
<li id="rowAddress1" runat="server">
<asp:Literal ID="lblAddress1" runat="server" />
<asp:Label ID="txbAddress1" runat="server" />
</li>
<li id="rowAddress2" runat="server">
<asp:Literal ID="lblAddress2" runat="server" />
<asp:Label ID="txbAddress2" runat="server" />
</li>
<li id="rowPostBox" runat="server">
<asp:Literal ID="lblPostBox" runat="server" />
<asp:Label ID="txbPostBox" runat="server" />
</li>
<li id="rowCountryCode" runat="server">
<asp:Literal ID="lblCountryCode" runat="server" />
<asp:DropDownList ID="ddlCountryCode" runat="server" DataTextField="CountryName" DataValueField="ID" />
</li>
<li id="rowPostalCode" runat="server">
<asp:Literal ID="lblPostalCode" runat="server" />
<asp:Label ID="txbPostalCode" runat="server" />
</li>
<li id="rowCity" runat="server">
<asp:Literal ID="lblCity" runat="server" />
<asp:Label ID="txbCity" runat="server" />
</li>
<li id="rowRegion" runat="server">
<asp:Literal ID="lblRegion" runat="server" />
<asp:Label ID="txbRegion" runat="server" />
</li>
<li id="rowadrRegionID" runat="server">
<asp:Literal ID="lbladrRegionID" runat="server" />
<asp:DropDownList ID="ddladrRegionID" runat="server" DataTextField="RegionName" DataValueField="ID" />
</li>
<li id="rowadrDistrict" runat="server">
<asp:Literal ID="lbladrDistrict" runat="server" />
<asp:Label ID="txbadrDistrict" runat="server" />
</li>
<li id="rowadrDistrictID" runat="server">
<asp:Literal ID="lbladrDistrictID" runat="server" />
<asp:DropDownList ID="ddladrDistrictID" runat="server" DataTextField="DistrictName" DataValueField="ID" />
</li>
</ul>
</div>
<div id="pnlContact" runat="server">
<div id="tlContact" runat="server"></div>
<ul id="lstContact" runat="server">
<li id="rowPhone" runat="server">
<asp:Literal ID="lblPhone" runat="server" />
<asp:Label ID="txbPhone" runat="server" />
</li>
<li id="rowPhoneCompany" runat="server">
<asp:Literal ID="lblPhoneCompany" runat="server" />
<asp:Label ID="txbPhoneCompany" runat="server" />
</li>
<li id="rowadrPhone3" runat="server">
<asp:Literal ID="lbladrPhone3" runat="server" />
<asp:Label ID="txbadrPhone3" runat="server" />
</li>
<li id="rowadrPhone4" runat="server">
<asp:Literal ID="lbladrPhone4" runat="server" />
<asp:Label ID="txbadrPhone4" runat="server" />
</li>
<li id="rowadrPhone5" runat="server">
<asp:Literal ID="lbladrPhone5" runat="server" />
<asp:Label ID="txbadrPhone5" runat="server" />
</li>
<li id="rowMobile" runat="server">
<asp:Literal ID="lblMobile" runat="server" />
<asp:Label ID="txbMobile" runat="server" />
</li>
<li id="rowFax" runat="server">
<asp:Literal ID="lblFax" runat="server" />
<asp:Label ID="txbFax" runat="server" />
</li>
<li id="rowEmail" runat="server">
<asp:Literal ID="lblEmail" runat="server" />
<asp:Label ID="txbEmail" runat="server" /> <%= mailto %>
</li>
<li id="rowadrEmail2" runat="server">
<asp:Literal ID="lbladrEmail2" runat="server" />
<asp:Label ID="txbadrEmail2" runat="server" />
</li>
<li id="rowWeb" runat="server">
<asp:Literal ID="lblWeb" runat="server" />
<asp:Label ID="txbWeb" runat="server" /> <%= webto %>
</li>
<li id="rowadrWeb2" runat="server">
<asp:Literal ID="lbladrWeb2" runat="server" />
<asp:Label ID="txbadrWeb2" runat="server" />
</li>
</ul>
</div>
<div id="pnlInfo" runat="server">
<div id="tlInfo" runat="server"></div>
<ul id="lstInfo" runat="server">
<li id="rowContactID" runat="server">
<asp:Literal ID="lblContactID" runat="server" />
<asp:Label ID="addlblContactID" runat="server" />
</li>
<li id="rowPassword" runat="server">
<asp:Literal ID="lblPassword" runat="server" />
<asp:Label ID="txbPassword" runat="server" />
</li>
<li id="rowUsername" runat="server">
<asp:Literal ID="lblUsername" runat="server" />
<asp:Label ID="txbUsername" runat="server" />
</li>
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
<li id="rowBounceCounter" runat="server">
<asp:Literal ID="lblBounceCounter" runat="server" />
<asp:Label ID="addlblBounceCounter" runat="server" />
</li>
<li id="rowLastUserID" runat="server">
<asp:Literal ID="lblLastUserID" runat="server" />
<asp:Label ID="addlblLastUserID" runat="server" />
</li>
<li id="rowSubscriberDate" runat="server">
<asp:Literal ID="lblSubscriberDate" runat="server" />
<asp:Label ID="addlblSubscriberDate" runat="server" />
</li>
<li id="rowLastUserDate" runat="server">
<asp:Literal ID="lblLastUserDate" runat="server" />
<asp:Label ID="addlblLastUserDate" runat="server" />
</li>
<li id="rowSource" runat="server">
<asp:Literal ID="lblSource" runat="server" />
<asp:Label ID="addlblSource" runat="server" />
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
<asp:Label ID="txbadrSupplement1" runat="server" />
</li>
<li id="rowadrSupplement2" runat="server">
<asp:Literal ID="lbladrSupplement2" runat="server" />
<asp:Label ID="txbadrSupplement2" runat="server" />
</li>
<li id="rowadrSupplement3" runat="server">
<asp:Literal ID="lbladrSupplement3" runat="server" />
<asp:Label ID="txbadrSupplement3" runat="server" />
</li>
<li id="rowadrSupplement4" runat="server">
<asp:Literal ID="lbladrSupplement4" runat="server" />
<asp:Label ID="txbadrSupplement4" runat="server" />
</li>
<li id="rowadrSupplement5" runat="server">
<asp:Literal ID="lbladrSupplement5" runat="server" />
<asp:Label ID="txbadrSupplement5" runat="server" />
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
<asp:Label ID="txbComment" runat="server" />
</li>
</ul>
</div>
