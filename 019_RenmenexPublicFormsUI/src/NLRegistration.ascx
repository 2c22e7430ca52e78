<%@ Control Language="C#" AutoEventWireup="true" Inherits="Renmenex.PublicForms.UI.NLRegistration" %>
<%@ Register TagPrefix="cc" TagName="ObjCategories" Src="~/ObjCategories.ascx" %>
<%@ Register TagPrefix="pf" Namespace="Renmenex.PublicForms.UI" Assembly="RenmenexPublicFormsUI" %>
<%@ Register TagPrefix="sys" Namespace="System.Web.UI" Assembly="System.Web" %>
<table id="tblPerson" runat="server" visible="false"><tr><td>
  <asp:Label ID="lblUsername" runat="server"></asp:Label>
  <asp:TextBox ID="txbUsername" runat="server"></asp:TextBox>
  <asp:RequiredFieldValidator ID="rfvUsername" runat="server" ControlToValidate="txbUsername" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <sys:UserControl ID="Categories1" runat="server" />
</td></tr>
</table>
<div id="cEmailSearch" runat="server" Visible="false">
  <asp:Literal ID="ltEmailCheck" runat="server"></asp:Literal>
  <div id="liEmailCheck" runat="server"></div>
  <div id="spanEmailCheckError" runat="server" Visible="false"></div>
  <asp:Literal ID="lblEmail2" runat="server"></asp:Literal>
  <asp:TextBox ID="txtEmailSearch" runat="server"></asp:TextBox>
  <asp:HiddenField ID="hdSelectedEmail" runat="server"></asp:HiddenField>
  <asp:Button ID="butSearch" runat="server" OnClick="butSearch_OnClick"></asp:Button>
</div>
<div id="cContentLeft" runat="server">
<div id="Text1Label" runat="server"></div>
<asp:ValidationSummary ID="ValidationSummary1" runat="server"></asp:ValidationSummary>
<asp:PlaceHolder ID="phForValidator" runat="server"></asp:PlaceHolder>
<asp:Literal ID="ltNewUserTitle" runat="server"></asp:Literal>
<div id="Text2Label" runat="server"></div>
<pf:OrderedChildren ID="orderedContainer" runat="server" Order="UserDefined">
<div id="rowPendingContactHeader" runat="server" Visible="false">
  <div id="lbAdvisor_PendingContactInfoLabel" runat="server" Visible="false"></div>
  <div id="IntroH2" runat="server"></div>
  <asp:Button ID="butSend_DoiMail_Yes" runat="server" OnClick="butSend_DoiMail_Yes_OnClick"></asp:Button>
  <input id="btnSendDoiMail_No" runat="server" type="button" />
</div>
<div id="rowPendingContactSubscriptionDate" runat="server" Visible="false">
  <div id="lbSubscriptionDate" runat="server"></div>
  <asp:TextBox ID="txtPendingContactSubscriptionDate" runat="server"></asp:TextBox>
</div>
<div id="rowEmail" runat="server" Visible="false">
  <asp:Label ID="EmailLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblEmail" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvEmail" runat="server" ControlToValidate="txbEmail" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RegularExpressionValidator ID="revEmail" runat="server" ControlToValidate="txbEmail" Enabled="false" ValidationExpression="\w+([-+.']\w+)*@\w+([-.]\w+)*\.\w+([-.]\w+)*" Display="Dynamic"></asp:RegularExpressionValidator>
  <asp:TextBox ID="txbEmail" runat="server"></asp:TextBox>
</div>
<div id="rowMailFormatID" runat="server" Visible="false">
  <asp:Label ID="MailFormatIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblMailFormatID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvMailFormatID" runat="server" ControlToValidate="ddlMailFormatID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaMailFormatID" runat="server" ControlToValidate="ddlMailFormatID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlMailFormatID" runat="server" DataValueField="ID" DataTextField="MailFormatName"></asp:DropDownList>
</div>
<div id="rowSalutationID" runat="server" Visible="false">
  <asp:Literal ID="lblSalutationID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvSalutationID" runat="server" ControlToValidate="ddlSalutationID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaSalutationID" runat="server" ControlToValidate="ddlSalutationID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlSalutationID" runat="server" DataValueField="ID" DataTextField="SalutationSingular"></asp:DropDownList>
</div>
<div id="rowTitleID" runat="server" Visible="false">
  <asp:Label ID="TitleIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblTitleID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvTitleID" runat="server" ControlToValidate="ddlTitleID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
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
  <asp:RequiredFieldValidator ID="rfvadrMiddleName" runat="server" ControlToValidate="txbadrMiddleName" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrMiddleName" runat="server"></asp:TextBox>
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
  <asp:RequiredFieldValidator ID="rfvPositionID" runat="server" ControlToValidate="ddlPositionID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaPositionID" runat="server" ControlToValidate="ddlPositionID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlPositionID" runat="server" DataValueField="ID" DataTextField="Positionname"></asp:DropDownList>
</div>
<div id="rowadrJob_position" runat="server" Visible="false">
  <asp:Label ID="PositionLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrJob_position" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rvaadrJob_position" runat="server" ControlToValidate="txbadrJob_position" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrJob_position" runat="server"></asp:TextBox>
</div>
<div id="rowJobID" runat="server" Visible="false">
  <asp:Label ID="JobIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblJobID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvJobID" runat="server" ControlToValidate="ddlJobID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaJobID" runat="server" ControlToValidate="ddlJobID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlJobID" runat="server" DataValueField="ID" DataTextField="Jobname"></asp:DropDownList>
</div>
<div id="rowadrJob" runat="server" Visible="false">
  <asp:Label ID="JobLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrJob" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrJob" runat="server" ControlToValidate="txbadrJob" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrJob" runat="server"></asp:TextBox>
</div>
<div id="rowBranchID" runat="server" Visible="false">
  <asp:Label ID="BranchIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblBranchID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvBranchID" runat="server" ControlToValidate="ddlBranchID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaBranchID" runat="server" ControlToValidate="ddlBranchID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlBranchID" runat="server" DataValueField="ID" DataTextField="Branchname"></asp:DropDownList>
</div>
<div id="rowadrBranch" runat="server" Visible="false">
  <asp:Label ID="BranchLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrBranch" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrBranch" runat="server" ControlToValidate="txbadrBranch" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrBranch" runat="server"></asp:TextBox>
</div>
<div id="rowInvestorTypeID" runat="server" Visible="false">
  <asp:Label ID="InvestorTypeIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblInvestorTypeID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvInvestorTypeID" runat="server" ControlToValidate="ddlInvestorTypeID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaInvestorTypeID" runat="server" ControlToValidate="ddlInvestorTypeID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlInvestorTypeID" runat="server" DataValueField="ID" DataTextField="InvestorTypename"></asp:DropDownList>
</div>
<div id="rowadrInvestorType" runat="server" Visible="false">
  <asp:Label ID="InvestorTypeLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrInvestorType" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrInvestorType" runat="server" ControlToValidate="txbadrInvestorType" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrInvestorType" runat="server"></asp:TextBox>
</div>
<div id="rowEmployeeID" runat="server" Visible="false">
  <asp:Label ID="EmployeeIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblEmployeeID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvEmployeeID" runat="server" ControlToValidate="ddlEmployeeID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaEmployeeID" runat="server" ControlToValidate="ddlEmployeeID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlEmployeeID" runat="server" DataValueField="ID" DataTextField="Employees"></asp:DropDownList>
</div>
<div id="rowadrEmployee" runat="server" Visible="false">
  <asp:Label ID="EmployeeLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrEmployee" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrEmployee" runat="server" ControlToValidate="txbadrEmployee" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrEmployee" runat="server"></asp:TextBox>
</div>
<div id="rowDepartementID" runat="server" Visible="false">
  <asp:Label ID="DepartementIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblDepartementID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvDepartementID" runat="server" ControlToValidate="ddlDepartementID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaDepartementID" runat="server" ControlToValidate="ddlDepartementID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlDepartementID" runat="server" DataValueField="ID" DataTextField="DepartmentName"></asp:DropDownList>
</div>
<div id="rowadrDepartement" runat="server" Visible="false">
  <asp:Label ID="DepartementLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrDepartement" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrDepartement" runat="server" ControlToValidate="txbadrDepartement" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrDepartement" runat="server"></asp:TextBox>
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
  <asp:RequiredFieldValidator ID="rfvSexID" runat="server" ControlToValidate="ddlSexID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaSexID" runat="server" ControlToValidate="ddlSexID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlSexID" runat="server" DataValueField="ID" DataTextField="SexName"></asp:DropDownList>
</div>
<div id="rowMaritalStatusID" runat="server" Visible="false">
  <asp:Label ID="MaritalStatusLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblMaritalStatusID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvMaritalStatusID" runat="server" ControlToValidate="ddlMaritalStatusID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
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
  <asp:RequiredFieldValidator ID="rfvCountryCode" runat="server" ControlToValidate="ddlCountryCode" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaCountryCode" runat="server" ControlToValidate="ddlCountryCode" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlCountryCode" runat="server" DataValueField="ID" DataTextField="CountryName"></asp:DropDownList>
</div>
<div id="rowPostalCode" runat="server" Visible="false">
  <asp:Label ID="PostalCodeLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPostalCode" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPostalCode" runat="server" ControlToValidate="txbPostalCode" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:Literal ID="lblCity" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvCity" runat="server" ControlToValidate="txbCity" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <div id="divPostalCode" runat="server"></div>
  <asp:TextBox ID="txbPostalCode" runat="server"></asp:TextBox>
  <div id="divCity" runat="server"></div>
  <asp:TextBox ID="txbCity" runat="server"></asp:TextBox>
</div>
<div id="rowPostalCode1" runat="server" Visible="false">
  <asp:Label ID="PostalCode1Label" runat="server"></asp:Label>
  <asp:Literal ID="lblPostalCode1" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPostalCode1" runat="server" ControlToValidate="txbPostalCode1" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPostalCode1" runat="server"></asp:TextBox>
</div>
<div id="rowCity1" runat="server" Visible="false">
  <asp:Label ID="City1Label" runat="server"></asp:Label>
  <asp:Literal ID="lblCity1" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvCity1" runat="server" ControlToValidate="txbCity1" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbCity1" runat="server"></asp:TextBox>
</div>
<div id="rowRegion" runat="server" Visible="false">
  <asp:Label ID="RegionLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblRegion" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvRegion" runat="server" ControlToValidate="txbRegion" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbRegion" runat="server"></asp:TextBox>
</div>
<div id="rowadrRegionID" runat="server" Visible="false">
  <asp:Label ID="RetionIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrRegionID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrRegionID" runat="server" ControlToValidate="ddladrRegionID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaadrRegionID" runat="server" ControlToValidate="ddladrRegionID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddladrRegionID" runat="server" DataValueField="ID" DataTextField="RegionName"></asp:DropDownList>
</div>
<div id="rowadrDistrict" runat="server" Visible="false">
  <asp:Label ID="DistrictLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrDistrict" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrDistrict" runat="server" ControlToValidate="txbadrDistrict" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrDistrict" runat="server"></asp:TextBox>
</div>
<div id="rowadrDistrictID" runat="server" Visible="false">
  <asp:Label ID="DisctrictIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lbladrDistrictID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrDistrictID" runat="server" ControlToValidate="ddladrDistrictID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaadrDistrictID" runat="server" ControlToValidate="ddladrDistrictID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddladrDistrictID" runat="server" DataValueField="ID" DataTextField="DistrictName"></asp:DropDownList>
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
  <asp:RequiredFieldValidator ID="rfvadrPhone3" runat="server" ControlToValidate="txbadrPhone3" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrPhone3" runat="server"></asp:TextBox>
</div>
<div id="rowadrPhone4" runat="server" Visible="false">
  <asp:Label ID="Phone4Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrPhone4" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrPhone4" runat="server" ControlToValidate="txbadrPhone4" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrPhone4" runat="server"></asp:TextBox>
</div>
<div id="rowadrPhone5" runat="server" Visible="false">
  <asp:Label ID="Phone5Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrPhone5" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrPhone5" runat="server" ControlToValidate="txbadrPhone5" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrPhone5" runat="server"></asp:TextBox>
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
  <asp:RequiredFieldValidator ID="rfvadrEmail2" runat="server" ControlToValidate="txbadrEmail2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrEmail2" runat="server"></asp:TextBox>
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
  <asp:RequiredFieldValidator ID="rfvadrWeb2" runat="server" ControlToValidate="txbadrWeb2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrWeb2" runat="server"></asp:TextBox>
</div>
<div id="rowPassword" runat="server" Visible="false">
  <asp:Label ID="PasswordLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPassword" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPassword" runat="server" ControlToValidate="txbPassword" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPassword" runat="server"></asp:TextBox>
</div>
<div id="rowPasswordCheck" runat="server" Visible="false">
  <asp:Label ID="PasswordCheckLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblPasswordCheck" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvPasswordCheck" runat="server" ControlToValidate="txbPasswordCheck" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbPasswordCheck" runat="server"></asp:TextBox>
</div>
<div id="rowLanguageID" runat="server" Visible="false">
  <asp:Label ID="LanguageIDLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblLanguageID" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvLanguageID" runat="server" ControlToValidate="ddlLanguageID" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaLanguageID" runat="server" ControlToValidate="ddlLanguageID" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddlLanguageID" runat="server" DataValueField="Id" DataTextField="Name"></asp:DropDownList>
</div>
<div id="rowadrSupplement1" runat="server" Visible="false">
  <asp:Label ID="Supplement1Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement1" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplement1" runat="server" ControlToValidate="txbadrSupplement1" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrSupplement1" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement2" runat="server" Visible="false">
  <asp:Label ID="Supplement2Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement2" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplement2" runat="server" ControlToValidate="txbadrSupplement2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrSupplement2" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement3" runat="server" Visible="false">
  <asp:Label ID="Supplement3Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement3" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplement3" runat="server" ControlToValidate="txbadrSupplement3" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrSupplement3" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement4" runat="server" Visible="false">
  <asp:Label ID="Supplement4Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement4" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplement4" runat="server" ControlToValidate="txbadrSupplement4" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrSupplement4" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplement5" runat="server" Visible="false">
  <asp:Label ID="Supplement5Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplement5" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplement5" runat="server" ControlToValidate="txbadrSupplement5" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:TextBox ID="txbadrSupplement5" runat="server"></asp:TextBox>
</div>
<div id="rowadrSupplementID1" runat="server" Visible="false">
  <asp:Label ID="SupplementID1Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID1" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplementID1" runat="server" ControlToValidate="ddladrSupplementID1" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaadrSupplementID1" runat="server" ControlToValidate="ddladrSupplementID1" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddladrSupplementID1" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowadrSupplementID2" runat="server" Visible="false">
  <asp:Label ID="SupplementID2Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID2" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplementID2" runat="server" ControlToValidate="ddladrSupplementID2" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaadrSupplementID2" runat="server" ControlToValidate="ddladrSupplementID2" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddladrSupplementID2" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowadrSupplementID3" runat="server" Visible="false">
  <asp:Label ID="SupplementID3Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID3" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplementID3" runat="server" ControlToValidate="ddladrSupplementID3" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaadrSupplementID3" runat="server" ControlToValidate="ddladrSupplementID3" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddladrSupplementID3" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowadrSupplementID4" runat="server" Visible="false">
  <asp:Label ID="SupplementID4Label" runat="server"></asp:Label>
  <asp:Literal ID="lbladrSupplementID4" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvadrSupplementID4" runat="server" ControlToValidate="ddladrSupplementID4" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <asp:RangeValidator ID="rvaadrSupplementID4" runat="server" ControlToValidate="ddladrSupplementID4" Enabled="false" Type="Integer" MinimumValue="1" MaximumValue="2147483647" Display="Dynamic"></asp:RangeValidator>
  <asp:DropDownList ID="ddladrSupplementID4" runat="server" DataValueField="ID" DataTextField="SupplementName"></asp:DropDownList>
</div>
<div id="rowComment" runat="server" Visible="false">
  <asp:Label ID="CommentLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblComment" runat="server"></asp:Literal>
  <div id="addrowComment" runat="server"></div>
  <asp:TextBox ID="txbComment" runat="server"></asp:TextBox>
</div>
<div id="rowCaptcha" runat="server" Visible="false">
  <asp:Label ID="CaptchaLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblCaptcha" runat="server"></asp:Literal>
  <asp:RequiredFieldValidator ID="rfvCaptcha" runat="server" ControlToValidate="txbCaptcha" Enabled="false" Display="Dynamic"></asp:RequiredFieldValidator>
  <img src="captcha.aspx" alt="" />
  <asp:TextBox ID="txbCaptcha" runat="server"></asp:TextBox>
</div>
</pf:OrderedChildren>
<asp:CheckBox ID="ckbOptionallyCollapsed" runat="server"></asp:CheckBox>
<pf:OrderedChildren ID="optionalContainer" runat="server"></pf:OrderedChildren>
<asp:PlaceHolder ID="phJavaScript" runat="server"></asp:PlaceHolder>
<asp:HiddenField ID="idServerStorage" runat="server"></asp:HiddenField>
<script type="text/javascript">
// A topic's confirmation box (CategoryRepeater) ticks or clears that topic in the topic list (ObjCategories' "cat" + id, posted as CatTopicID).
function checkedChange(cb, catTopicId) { var topic = document.getElementById('cat' + catTopicId); if (topic) topic.checked = cb.checked; }
</script>
<asp:Repeater ID="CategoryRepeater" runat="server" OnItemDataBound="CategoryRepeater_ItemDataBound"><ItemTemplate>
  <div><asp:CheckBox ID="cb" runat="server"></asp:CheckBox><asp:Label ID="lblMandatory" runat="server" CssClass="validation">*</asp:Label><asp:Label ID="lbl" runat="server"></asp:Label>
  <asp:HiddenField ID="hdnMandatory" runat="server"></asp:HiddenField><asp:HiddenField ID="hdnCatTopicId" runat="server"></asp:HiddenField></div>
</ItemTemplate></asp:Repeater>
<asp:CustomValidator ID="cv" runat="server" Enabled="false" Display="Dynamic" OnServerValidate="cv_ServerValidate"></asp:CustomValidator>
<asp:CheckBox ID="ckbTrackingConfirmation" runat="server"></asp:CheckBox>
<asp:Button ID="butSave" runat="server" OnClick="butSave_Click"></asp:Button>
<div id="Text3Label" runat="server"></div>
</div>
<div id="cContentRight" runat="server">
  <div id="CategoryTitleLabel" runat="server">
    <asp:Literal ID="CategoryTitleLiteral" runat="server"></asp:Literal>
  </div>
  <div id="CategoryTextLabel" runat="server"></div>
  <asp:Literal ID="CategoriesRequired" runat="server"></asp:Literal>
  <asp:CustomValidator ID="CategoriesValidation" runat="server" Enabled="false" Display="Dynamic" OnServerValidate="CategoriesValidation_ServerValidate"></asp:CustomValidator>
  <cc:ObjCategories ID="ObjCategories1" runat="server" />
  <div id="titleSaveSuccess" runat="server" Visible="false">
    <asp:Literal ID="litSaveSuccess" runat="server"></asp:Literal>
  </div>
  <div id="titleSaveUnSuccess" runat="server" Visible="false">
    <asp:Literal ID="litSaveUnSuccess" runat="server"></asp:Literal>
  </div>
  <input id="hidSuccess" runat="server" type="hidden" />
  <asp:Button ID="butSave2" runat="server" Visible="false" OnClick="butSave_Click"></asp:Button>
  <asp:Button ID="butReset" runat="server" Visible="false"></asp:Button>
</div>
<%-- the topic's confirmation (form's label container nl_categories_B_<form>, CountryConfirmCatId): CountryConfirmScript
     shows it while that topic is ticked --%>
<div id="CountryConfirm" style="display:none">
<div id="rowCountryConfirm" runat="server">
  <input id="chkCountryConfirm" runat="server" type="checkbox" />
  <asp:Label ID="CountryConfirmLabel" runat="server"></asp:Label>
  <asp:Literal ID="lblCountryConfirm" runat="server"></asp:Literal>
  <asp:CustomValidator ID="CountryConfirmValidation" runat="server" Display="Dynamic" OnServerValidate="CountryConfirm_ServerValidate"></asp:CustomValidator>
  <asp:Literal ID="CountryConfirmScript" runat="server"></asp:Literal>
</div>
</div>
<div id="titleSaveSuccessReset" runat="server" Visible="false">
  <asp:Literal ID="litSaveSuccessReset" runat="server"></asp:Literal>
</div>
<div id="titleSendDoiEmailSuccess" runat="server" Visible="false">
  <asp:Literal ID="litSendDoiEmailSuccess" runat="server"></asp:Literal>
</div>
<div id="cModalConfirmStatus2" runat="server"></div>
<asp:Literal ID="ltModalConfirm" runat="server"></asp:Literal>
<div id="cModalError" runat="server"></div>
<asp:Literal ID="ltModalError" runat="server"></asp:Literal>
<div id="cModalSaved" runat="server"></div>
<asp:Literal ID="ltModalSaved" runat="server"></asp:Literal>
<asp:Literal ID="ScriptPostSearch" runat="server"></asp:Literal>
