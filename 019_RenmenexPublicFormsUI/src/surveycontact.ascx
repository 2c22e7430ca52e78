<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.surveycontact" %>
<div id="ContentPart" runat="server"></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<asp:Label ID="EmailLabel" runat="server"></asp:Label>
<asp:Literal ID="lblEmail" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="rfvEmail" runat="server" ControlToValidate="txbEmail" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:RegularExpressionValidator ID="revEmail" runat="server" ControlToValidate="txbEmail" Enabled="false" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" Display="Dynamic"></asp:RegularExpressionValidator>
<asp:TextBox ID="txbEmail" runat="server"></asp:TextBox>
<div id="rowMailFormatID" runat="server" Visible="false">
  <asp:Label ID="MailFormatIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblMailFormatID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaMailFormatID" runat="server" ControlToValidate="ddlMailFormatID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlMailFormatID" runat="server" DataValueField="ID" DataTextField="MailFormatName"></asp:DropDownList>
</div>
<div id="rowSalutationID" runat="server" Visible="false">
  <asp:Literal ID="lblSalutationID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSalutationID" runat="server" ControlToValidate="ddlSalutationID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RadioButtonList ID="ddlSalutationID" runat="server" DataValueField="ID" DataTextField="SalutationSingular"></asp:RadioButtonList>
</div>
<div id="rowTitleID" runat="server" Visible="false">
  <asp:Label ID="TitleIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblTitleID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaTitleID" runat="server" ControlToValidate="ddlTitleID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlTitleID" runat="server" DataValueField="ID" DataTextField="Titlename"></asp:DropDownList>
</div>
<div id="rowSurName" runat="server" Visible="false">
  <asp:Label ID="SurNameLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblSurName" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSurName" runat="server" ControlToValidate="txbSurName" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbSurName" runat="server"></asp:TextBox>
</div>
<div id="rowFirstName" runat="server" Visible="false">
  <asp:Label ID="FirstNameLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblFirstName" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvFirstName" runat="server" ControlToValidate="txbFirstName" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbFirstName" runat="server"></asp:TextBox>
</div>
<div id="rowadrMiddleName" runat="server" Visible="false">
  <asp:Label ID="MiddleNameLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrMiddleName" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvMiddleName" runat="server" ControlToValidate="txbMiddleName" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbMiddleName" runat="server"></asp:TextBox>
</div>
<div id="rowCompany" runat="server" Visible="false">
  <asp:Label ID="CompanyLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblCompany" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvCompany" runat="server" ControlToValidate="txbCompany" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbCompany" runat="server"></asp:TextBox>
</div>
<div id="rowPositionID" runat="server" Visible="false">
  <asp:Label ID="PositionIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPositionID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaPositionID" runat="server" ControlToValidate="ddlPositionID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlPositionID" runat="server" DataValueField="ID" DataTextField="Positionname"></asp:DropDownList>
</div>
<div id="rowadrJob_position" runat="server" Visible="false">
  <asp:Label ID="PositionLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrJob_position" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rvaPosition" runat="server" ControlToValidate="txbPosition" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPosition" runat="server"></asp:TextBox>
</div>
<div id="rowJobID" runat="server" Visible="false">
  <asp:Label ID="JobIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblJobID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaJobID" runat="server" ControlToValidate="ddlJobID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlJobID" runat="server" DataValueField="ID" DataTextField="Jobname"></asp:DropDownList>
</div>
<div id="rowadrJob" runat="server" Visible="false">
  <asp:Label ID="JobLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrJob" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvJob" runat="server" ControlToValidate="txbJob" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbJob" runat="server"></asp:TextBox>
</div>
<div id="rowBranchID" runat="server" Visible="false">
  <asp:Label ID="BranchIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblBranchID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaBranchID" runat="server" ControlToValidate="ddlBranchID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlBranchID" runat="server" DataValueField="ID" DataTextField="Branchname"></asp:DropDownList>
</div>
<div id="rowadrBranch" runat="server" Visible="false">
  <asp:Label ID="BranchLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrBranch" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvBranch" runat="server" ControlToValidate="txbBranch" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbBranch" runat="server"></asp:TextBox>
</div>
<div id="rowEmployeeID" runat="server" Visible="false">
  <asp:Label ID="EmployeeIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblEmployeeID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaEmployeeID" runat="server" ControlToValidate="ddlEmployeeID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlEmployeeID" runat="server" DataValueField="ID" DataTextField="Employees"></asp:DropDownList>
</div>
<div id="rowadrEmployee" runat="server" Visible="false">
  <asp:Label ID="EmployeeLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrEmployee" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvEmployee" runat="server" ControlToValidate="txbEmployee" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbEmployee" runat="server"></asp:TextBox>
</div>
<div id="rowDepartementID" runat="server" Visible="false">
  <asp:Label ID="DepartementIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblDepartementID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaDepartementID" runat="server" ControlToValidate="ddlDepartementID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlDepartementID" runat="server" DataValueField="ID" DataTextField="DepartmentName"></asp:DropDownList>
</div>
<div id="rowadrDepartement" runat="server" Visible="false">
  <asp:Label ID="DepartementLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrDepartement" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvDepartement" runat="server" ControlToValidate="txbDepartement" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbDepartement" runat="server"></asp:TextBox>
</div>
<div id="rowDateOfBirth" runat="server" Visible="false">
  <asp:Label ID="DateOfBirthLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblDateOfBirth" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvDateOfBirth" runat="server" ControlToValidate="txbDateOfBirth" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbDateOfBirth" runat="server"></asp:TextBox>
</div>
<div id="rowCompanyFormation" runat="server" Visible="false">
  <asp:Label ID="CompanyFormationLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblCompanyFormation" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvCompanyFormation" runat="server" ControlToValidate="txbCompanyFormation" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbCompanyFormation" runat="server"></asp:TextBox>
</div>
<div id="rowSexID" runat="server" Visible="false">
  <asp:Label ID="SexIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblSexID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaSexID" runat="server" ControlToValidate="ddlSexID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlSexID" runat="server" DataValueField="ID" DataTextField="SexName"></asp:DropDownList>
</div>
<div id="rowMaritalStatusID" runat="server" Visible="false">
  <asp:Label ID="MaritalStatusLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblMaritalStatusID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaMaritalStatusID" runat="server" ControlToValidate="ddlMaritalStatusID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlMaritalStatusID" runat="server" DataValueField="ID" DataTextField="MaritalStatusName"></asp:DropDownList>
</div>
<div id="rowAddress1" runat="server" Visible="false">
  <asp:Label ID="Address1Label" runat="server"></asp:Label>
  <asp:Literal ID="lblAddress1" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvAddress1" runat="server" ControlToValidate="txbAddress1" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbAddress1" runat="server"></asp:TextBox>
</div>
<div id="rowAddress2" runat="server" Visible="false">
  <asp:Label ID="Address2Label" runat="server"></asp:Label>
  <asp:Literal ID="lblAddress2" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvAddress2" runat="server" ControlToValidate="txbAddress2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbAddress2" runat="server"></asp:TextBox>
</div>
<div id="rowPostBox" runat="server" Visible="false">
  <asp:Label ID="PostBoxLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPostBox" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPostBox" runat="server" ControlToValidate="txbPostBox" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPostBox" runat="server"></asp:TextBox>
</div>
<div id="rowCountryCode" runat="server" Visible="false">
  <asp:Label ID="CountryLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblCountryCode" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaCountryCode" runat="server" ControlToValidate="ddlCountryCode" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlCountryCode" runat="server" DataValueField="ID" DataTextField="CountryName"></asp:DropDownList>
</div>
<div id="rowPostalCode" runat="server" Visible="false">
  <asp:Label ID="PostalCodeLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPostalCode" runat="server"></asp:Literal>
</div>
<asp:Literal ID="lblCity" runat="server"></asp:Literal>
<asp:RequiredFieldValidator ID="rfvPostalCode" runat="server" ControlToValidate="txbPostalCode" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:RequiredFieldValidator ID="rfvCity" runat="server" ControlToValidate="txbCity" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
<asp:TextBox ID="txbPostalCode" runat="server"></asp:TextBox>
<asp:TextBox ID="txbCity" runat="server"></asp:TextBox>
<div id="rowRegion" runat="server" Visible="false">
  <asp:Label ID="RegionLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblRegion" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvRegion" runat="server" ControlToValidate="txbRegion" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbRegion" runat="server"></asp:TextBox>
</div>
<div id="rowadrRegionID" runat="server" Visible="false">
  <asp:Label ID="RetionIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrRegionID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rfvRegionID" runat="server" ControlToValidate="ddlRegion" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlRegion" runat="server" DataValueField="ID" DataTextField="RegionName"></asp:DropDownList>
</div>
<div id="rowadrDistrict" runat="server" Visible="false">
  <asp:Label ID="DistrictLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrDistrict" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvDistrict" runat="server" ControlToValidate="txbDistrict" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbDistrict" runat="server"></asp:TextBox>
</div>
<div id="rowadrDistrictID" runat="server" Visible="false">
  <asp:Label ID="DisctrictIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrDistrictID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaDistrictID" runat="server" ControlToValidate="ddlDistrict" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlDistrict" runat="server" DataValueField="ID" DataTextField="DistrictName"></asp:DropDownList>
</div>
<div id="rowPhone" runat="server" Visible="false">
  <asp:Label ID="Phone1Label" runat="server"></asp:Label>
  <asp:Literal ID="lblPhone" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPhone" runat="server" ControlToValidate="txbPhone" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPhone" runat="server"></asp:TextBox>
</div>
<div id="rowPhoneCompany" runat="server" Visible="false">
  <asp:Label ID="Phone2Label" runat="server"></asp:Label>
  <asp:Literal ID="lblPhoneCompany" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPhoneCompany" runat="server" ControlToValidate="txbPhoneCompany" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPhoneCompany" runat="server"></asp:TextBox>
</div>
<div id="rowadrPhone3" runat="server" Visible="false">
  <asp:Label ID="Phone3Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrPhone3" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPhone3" runat="server" ControlToValidate="txbPhone3" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPhone3" runat="server"></asp:TextBox>
</div>
<div id="rowadrPhone4" runat="server" Visible="false">
  <asp:Label ID="Phone4Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrPhone4" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPhone4" runat="server" ControlToValidate="txbPhone4" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPhone4" runat="server"></asp:TextBox>
</div>
<div id="rowadrPhone5" runat="server" Visible="false">
  <asp:Label ID="Phone5Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrPhone5" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPhone5" runat="server" ControlToValidate="txbPhone5" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPhone5" runat="server"></asp:TextBox>
</div>
<div id="rowMobile" runat="server" Visible="false">
  <asp:Label ID="MobileLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblMobile" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvMobile" runat="server" ControlToValidate="txbMobile" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbMobile" runat="server"></asp:TextBox>
</div>
<div id="rowFax" runat="server" Visible="false">
  <asp:Label ID="FaxLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblFax" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvFax" runat="server" ControlToValidate="txbFax" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbFax" runat="server"></asp:TextBox>
</div>
<div id="rowadrEmail2" runat="server" Visible="false">
  <asp:Label ID="Email2Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrEmail2" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvEmail2" runat="server" ControlToValidate="txbEmail2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbEmail2" runat="server"></asp:TextBox>
</div>
<div id="rowWeb" runat="server" Visible="false">
  <asp:Label ID="WebLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblWeb" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvWeb" runat="server" ControlToValidate="txbWeb" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbWeb" runat="server"></asp:TextBox>
</div>
<div id="rowadrWeb2" runat="server" Visible="false">
  <asp:Label ID="Web2Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrWeb2" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvWeb2" runat="server" ControlToValidate="txbWeb2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbWeb2" runat="server"></asp:TextBox>
</div>
<div id="rowPassword" runat="server" Visible="false">
  <asp:Label ID="PasswordLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPassword" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPassword" runat="server" ControlToValidate="txbPassword" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPassword" runat="server"></asp:TextBox>
</div>
<div id="rowLanguageID" runat="server" Visible="false">
  <asp:Label ID="LanguageIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblLanguageID" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaLanguageID" runat="server" ControlToValidate="ddlLanguageID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlLanguageID" runat="server" DataValueField="Id" DataTextField="Name"></asp:DropDownList>
</div>
<div id="rowadrSupplement1" runat="server" Visible="false">
  <asp:Label ID="Supplement1Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement1" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSupplement1" runat="server" ControlToValidate="txbSupplement1" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbSupplement1" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement2" runat="server" Visible="false">
  <asp:Label ID="Supplement2Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement2" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSupplement2" runat="server" ControlToValidate="txbSupplement2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbSupplement2" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement3" runat="server" Visible="false">
  <asp:Label ID="Supplement3Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement3" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSupplement3" runat="server" ControlToValidate="txbSupplement3" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbSupplement3" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement4" runat="server" Visible="false">
  <asp:Label ID="Supplement4Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement4" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSupplement4" runat="server" ControlToValidate="txbSupplement4" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbSupplement4" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement5" runat="server" Visible="false">
  <asp:Label ID="Supplement5Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement5" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSupplement5" runat="server" ControlToValidate="txbSupplement5" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbSupplement5" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplementID1" runat="server" Visible="false">
  <asp:Label ID="SupplementID1Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID1" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaSupplementID1" runat="server" ControlToValidate="ddlSupplement1" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlSupplement1" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowadrSupplementID2" runat="server" Visible="false">
  <asp:Label ID="SupplementID2Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID2" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaSupplementID2" runat="server" ControlToValidate="ddlSupplement2" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlSupplement2" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowadrSupplementID3" runat="server" Visible="false">
  <asp:Label ID="SupplementID3Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID3" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaSupplementID3" runat="server" ControlToValidate="ddlSupplement3" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlSupplement3" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowadrSupplementID4" runat="server" Visible="false">
  <asp:Label ID="SupplementID4Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID4" runat="server"></asp:Literal>
  <asp:RangeValidator ID="rvaSupplementID4" runat="server" ControlToValidate="ddlSupplement4" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlSupplement4" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowComment" runat="server" Visible="false">
  <asp:Label ID="CommentLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblComment" runat="server"></asp:Literal>
  <div id="addrowComment" runat="server"></div>
  <asp:TextBox ID="txbComment" runat="server"></asp:TextBox>
</div>
<asp:Literal ID="CategoriesLiteral" runat="server"></asp:Literal>
<asp:Button ID="SaveButton" runat="server" OnClick="butSave_Click"></asp:Button>
