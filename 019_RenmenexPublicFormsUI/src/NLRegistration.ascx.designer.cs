using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

namespace Renmenex.PublicForms.UI
{
    public partial class NLRegistration
    {
        protected HtmlTable tblPerson;
        protected Label lblUsername;
        protected TextBox txbUsername;
        protected RequiredFieldValidator rfvUsername;
        protected UserControl Categories1;

        protected HtmlGenericControl cEmailSearch;
        protected Literal ltEmailCheck;
        protected HtmlGenericControl liEmailCheck;
        protected HtmlGenericControl spanEmailCheckError;
        protected Literal lblEmail2;
        protected TextBox txtEmailSearch;
        protected HiddenField hdSelectedEmail;
        protected Button butSearch;
        protected HtmlGenericControl cContentLeft;
        protected HtmlGenericControl Text1Label;
        protected ValidationSummary ValidationSummary1;
        protected PlaceHolder phForValidator;
        protected Literal ltNewUserTitle;
        protected HtmlGenericControl Text2Label;
        protected OrderedChildren orderedContainer;
        protected HtmlGenericControl rowPendingContactHeader;
        protected HtmlGenericControl lbAdvisor_PendingContactInfoLabel;
        protected HtmlGenericControl IntroH2;
        protected Button butSend_DoiMail_Yes;
        protected HtmlInputButton btnSendDoiMail_No;
        protected HtmlGenericControl rowPendingContactSubscriptionDate;
        protected HtmlGenericControl lbSubscriptionDate;
        protected TextBox txtPendingContactSubscriptionDate;

        protected HtmlGenericControl rowEmail;
        protected Label EmailLabel;
        protected Literal lblEmail;
        protected RequiredFieldValidator rfvEmail;
        protected RegularExpressionValidator revEmail;
        protected TextBox txbEmail;

        protected HtmlGenericControl rowMailFormatID;
        protected Label MailFormatIDLabel;
        protected Literal lblMailFormatID;
        protected RequiredFieldValidator rfvMailFormatID;
        protected RangeValidator rvaMailFormatID;
        protected DropDownList ddlMailFormatID;

        protected HtmlGenericControl rowSalutationID;
        protected Literal lblSalutationID;
        protected RequiredFieldValidator rfvSalutationID;
        protected RangeValidator rvaSalutationID;
        protected DropDownList ddlSalutationID;

        protected HtmlGenericControl rowTitleID;
        protected Label TitleIDLabel;
        protected Literal lblTitleID;
        protected RequiredFieldValidator rfvTitleID;
        protected RangeValidator rvaTitleID;
        protected DropDownList ddlTitleID;

        protected HtmlGenericControl rowSurName;
        protected Label SurNameLabel;
        protected Literal lblSurName;
        protected RequiredFieldValidator rfvSurName;
        protected TextBox txbSurName;

        protected HtmlGenericControl rowFirstName;
        protected Label FirstNameLabel;
        protected Literal lblFirstName;
        protected RequiredFieldValidator rfvFirstName;
        protected TextBox txbFirstName;

        protected HtmlGenericControl rowadrMiddleName;
        protected Label MiddleNameLabel;
        protected Literal lbladrMiddleName;
        protected RequiredFieldValidator rfvadrMiddleName;
        protected TextBox txbadrMiddleName;

        protected HtmlGenericControl rowCompany;
        protected Label CompanyLabel;
        protected Literal lblCompany;
        protected RequiredFieldValidator rfvCompany;
        protected TextBox txbCompany;

        protected HtmlGenericControl rowPositionID;
        protected Label PositionIDLabel;
        protected Literal lblPositionID;
        protected RequiredFieldValidator rfvPositionID;
        protected RangeValidator rvaPositionID;
        protected DropDownList ddlPositionID;

        protected HtmlGenericControl rowadrJob_position;
        protected Label PositionLabel;
        protected Literal lbladrJob_position;
        protected RequiredFieldValidator rvaadrJob_position;
        protected TextBox txbadrJob_position;

        protected HtmlGenericControl rowJobID;
        protected Label JobIDLabel;
        protected Literal lblJobID;
        protected RequiredFieldValidator rfvJobID;
        protected RangeValidator rvaJobID;
        protected DropDownList ddlJobID;

        protected HtmlGenericControl rowadrJob;
        protected Label JobLabel;
        protected Literal lbladrJob;
        protected RequiredFieldValidator rfvadrJob;
        protected TextBox txbadrJob;

        protected HtmlGenericControl rowBranchID;
        protected Label BranchIDLabel;
        protected Literal lblBranchID;
        protected RequiredFieldValidator rfvBranchID;
        protected RangeValidator rvaBranchID;
        protected DropDownList ddlBranchID;

        protected HtmlGenericControl rowadrBranch;
        protected Label BranchLabel;
        protected Literal lbladrBranch;
        protected RequiredFieldValidator rfvadrBranch;
        protected TextBox txbadrBranch;

        protected HtmlGenericControl rowInvestorTypeID;
        protected Label InvestorTypeIDLabel;
        protected Literal lblInvestorTypeID;
        protected RequiredFieldValidator rfvInvestorTypeID;
        protected RangeValidator rvaInvestorTypeID;
        protected DropDownList ddlInvestorTypeID;

        protected HtmlGenericControl rowadrInvestorType;
        protected Label InvestorTypeLabel;
        protected Literal lbladrInvestorType;
        protected RequiredFieldValidator rfvadrInvestorType;
        protected TextBox txbadrInvestorType;

        protected HtmlGenericControl rowEmployeeID;
        protected Label EmployeeIDLabel;
        protected Literal lblEmployeeID;
        protected RequiredFieldValidator rfvEmployeeID;
        protected RangeValidator rvaEmployeeID;
        protected DropDownList ddlEmployeeID;

        protected HtmlGenericControl rowadrEmployee;
        protected Label EmployeeLabel;
        protected Literal lbladrEmployee;
        protected RequiredFieldValidator rfvadrEmployee;
        protected TextBox txbadrEmployee;

        protected HtmlGenericControl rowDepartementID;
        protected Label DepartementIDLabel;
        protected Literal lblDepartementID;
        protected RequiredFieldValidator rfvDepartementID;
        protected RangeValidator rvaDepartementID;
        protected DropDownList ddlDepartementID;

        protected HtmlGenericControl rowadrDepartement;
        protected Label DepartementLabel;
        protected Literal lbladrDepartement;
        protected RequiredFieldValidator rfvadrDepartement;
        protected TextBox txbadrDepartement;

        protected HtmlGenericControl rowDateOfBirth;
        protected Label DateOfBirthLabel;
        protected Literal lblDateOfBirth;
        protected RequiredFieldValidator rfvDateOfBirth;
        protected TextBox txbDateOfBirth;

        protected HtmlGenericControl rowCompanyFormation;
        protected Label CompanyFormationLabel;
        protected Literal lblCompanyFormation;
        protected RequiredFieldValidator rfvCompanyFormation;
        protected TextBox txbCompanyFormation;

        protected HtmlGenericControl rowSexID;
        protected Label SexIDLabel;
        protected Literal lblSexID;
        protected RequiredFieldValidator rfvSexID;
        protected RangeValidator rvaSexID;
        protected DropDownList ddlSexID;

        protected HtmlGenericControl rowMaritalStatusID;
        protected Label MaritalStatusLabel;
        protected Literal lblMaritalStatusID;
        protected RequiredFieldValidator rfvMaritalStatusID;
        protected RangeValidator rvaMaritalStatusID;
        protected DropDownList ddlMaritalStatusID;

        protected HtmlGenericControl rowAddress1;
        protected Label Address1Label;
        protected Literal lblAddress1;
        protected RequiredFieldValidator rfvAddress1;
        protected TextBox txbAddress1;

        protected HtmlGenericControl rowAddress2;
        protected Label Address2Label;
        protected Literal lblAddress2;
        protected RequiredFieldValidator rfvAddress2;
        protected TextBox txbAddress2;

        protected HtmlGenericControl rowPostBox;
        protected Label PostBoxLabel;
        protected Literal lblPostBox;
        protected RequiredFieldValidator rfvPostBox;
        protected TextBox txbPostBox;

        protected HtmlGenericControl rowCountryCode;
        protected Label CountryLabel;
        protected Literal lblCountryCode;
        protected RequiredFieldValidator rfvCountryCode;
        protected RangeValidator rvaCountryCode;
        protected DropDownList ddlCountryCode;

        protected HtmlGenericControl rowPostalCode;
        protected Label PostalCodeLabel;
        protected Literal lblPostalCode;
        protected RequiredFieldValidator rfvPostalCode;
        protected Literal lblCity;
        protected RequiredFieldValidator rfvCity;
        protected HtmlGenericControl divPostalCode;
        protected TextBox txbPostalCode;
        protected HtmlGenericControl divCity;
        protected TextBox txbCity;

        protected HtmlGenericControl rowPostalCode1;
        protected Label PostalCode1Label;
        protected Literal lblPostalCode1;
        protected RequiredFieldValidator rfvPostalCode1;
        protected TextBox txbPostalCode1;

        protected HtmlGenericControl rowCity1;
        protected Label City1Label;
        protected Literal lblCity1;
        protected RequiredFieldValidator rfvCity1;
        protected TextBox txbCity1;

        protected HtmlGenericControl rowRegion;
        protected Label RegionLabel;
        protected Literal lblRegion;
        protected RequiredFieldValidator rfvRegion;
        protected TextBox txbRegion;

        protected HtmlGenericControl rowadrRegionID;
        protected Label RetionIDLabel;
        protected Literal lbladrRegionID;
        protected RequiredFieldValidator rfvadrRegionID;
        protected RangeValidator rvaadrRegionID;
        protected DropDownList ddladrRegionID;

        protected HtmlGenericControl rowadrDistrict;
        protected Label DistrictLabel;
        protected Literal lbladrDistrict;
        protected RequiredFieldValidator rfvadrDistrict;
        protected TextBox txbadrDistrict;

        protected HtmlGenericControl rowadrDistrictID;
        protected Label DisctrictIDLabel;
        protected Literal lbladrDistrictID;
        protected RequiredFieldValidator rfvadrDistrictID;
        protected RangeValidator rvaadrDistrictID;
        protected DropDownList ddladrDistrictID;

        protected HtmlGenericControl rowPhone;
        protected Label Phone1Label;
        protected Literal lblPhone;
        protected RequiredFieldValidator rfvPhone;
        protected TextBox txbPhone;

        protected HtmlGenericControl rowPhoneCompany;
        protected Label Phone2Label;
        protected Literal lblPhoneCompany;
        protected RequiredFieldValidator rfvPhoneCompany;
        protected TextBox txbPhoneCompany;

        protected HtmlGenericControl rowadrPhone3;
        protected Label Phone3Label;
        protected Literal lbladrPhone3;
        protected RequiredFieldValidator rfvadrPhone3;
        protected TextBox txbadrPhone3;

        protected HtmlGenericControl rowadrPhone4;
        protected Label Phone4Label;
        protected Literal lbladrPhone4;
        protected RequiredFieldValidator rfvadrPhone4;
        protected TextBox txbadrPhone4;

        protected HtmlGenericControl rowadrPhone5;
        protected Label Phone5Label;
        protected Literal lbladrPhone5;
        protected RequiredFieldValidator rfvadrPhone5;
        protected TextBox txbadrPhone5;

        protected HtmlGenericControl rowMobile;
        protected Label MobileLabel;
        protected Literal lblMobile;
        protected RequiredFieldValidator rfvMobile;
        protected TextBox txbMobile;

        protected HtmlGenericControl rowFax;
        protected Label FaxLabel;
        protected Literal lblFax;
        protected RequiredFieldValidator rfvFax;
        protected TextBox txbFax;

        protected HtmlGenericControl rowadrEmail2;
        protected Label Email2Label;
        protected Literal lbladrEmail2;
        protected RequiredFieldValidator rfvadrEmail2;
        protected TextBox txbadrEmail2;

        protected HtmlGenericControl rowWeb;
        protected Label WebLabel;
        protected Literal lblWeb;
        protected RequiredFieldValidator rfvWeb;
        protected TextBox txbWeb;

        protected HtmlGenericControl rowadrWeb2;
        protected Label Web2Label;
        protected Literal lbladrWeb2;
        protected RequiredFieldValidator rfvadrWeb2;
        protected TextBox txbadrWeb2;

        protected HtmlGenericControl rowPassword;
        protected Label PasswordLabel;
        protected Literal lblPassword;
        protected RequiredFieldValidator rfvPassword;
        protected TextBox txbPassword;

        protected HtmlGenericControl rowPasswordCheck;
        protected Label PasswordCheckLabel;
        protected Literal lblPasswordCheck;
        protected RequiredFieldValidator rfvPasswordCheck;
        protected TextBox txbPasswordCheck;

        protected HtmlGenericControl rowLanguageID;
        protected Label LanguageIDLabel;
        protected Literal lblLanguageID;
        protected RequiredFieldValidator rfvLanguageID;
        protected RangeValidator rvaLanguageID;
        protected DropDownList ddlLanguageID;

        protected HtmlGenericControl rowadrSupplement1;
        protected Label Supplement1Label;
        protected Literal lbladrSupplement1;
        protected RequiredFieldValidator rfvadrSupplement1;
        protected TextBox txbadrSupplement1;

        protected HtmlGenericControl rowadrSupplement2;
        protected Label Supplement2Label;
        protected Literal lbladrSupplement2;
        protected RequiredFieldValidator rfvadrSupplement2;
        protected TextBox txbadrSupplement2;

        protected HtmlGenericControl rowadrSupplement3;
        protected Label Supplement3Label;
        protected Literal lbladrSupplement3;
        protected RequiredFieldValidator rfvadrSupplement3;
        protected TextBox txbadrSupplement3;

        protected HtmlGenericControl rowadrSupplement4;
        protected Label Supplement4Label;
        protected Literal lbladrSupplement4;
        protected RequiredFieldValidator rfvadrSupplement4;
        protected TextBox txbadrSupplement4;

        protected HtmlGenericControl rowadrSupplement5;
        protected Label Supplement5Label;
        protected Literal lbladrSupplement5;
        protected RequiredFieldValidator rfvadrSupplement5;
        protected TextBox txbadrSupplement5;

        protected HtmlGenericControl rowadrSupplementID1;
        protected Label SupplementID1Label;
        protected Literal lbladrSupplementID1;
        protected RequiredFieldValidator rfvadrSupplementID1;
        protected RangeValidator rvaadrSupplementID1;
        protected DropDownList ddladrSupplementID1;

        protected HtmlGenericControl rowadrSupplementID2;
        protected Label SupplementID2Label;
        protected Literal lbladrSupplementID2;
        protected RequiredFieldValidator rfvadrSupplementID2;
        protected RangeValidator rvaadrSupplementID2;
        protected DropDownList ddladrSupplementID2;

        protected HtmlGenericControl rowadrSupplementID3;
        protected Label SupplementID3Label;
        protected Literal lbladrSupplementID3;
        protected RequiredFieldValidator rfvadrSupplementID3;
        protected RangeValidator rvaadrSupplementID3;
        protected DropDownList ddladrSupplementID3;

        protected HtmlGenericControl rowadrSupplementID4;
        protected Label SupplementID4Label;
        protected Literal lbladrSupplementID4;
        protected RequiredFieldValidator rfvadrSupplementID4;
        protected RangeValidator rvaadrSupplementID4;
        protected DropDownList ddladrSupplementID4;

        protected HtmlGenericControl rowComment;
        protected Label CommentLabel;
        protected Literal lblComment;
        protected HtmlGenericControl addrowComment;
        protected TextBox txbComment;

        protected HtmlGenericControl rowCaptcha;
        protected Label CaptchaLabel;
        protected Literal lblCaptcha;
        protected RequiredFieldValidator rfvCaptcha;
        protected TextBox txbCaptcha;

        protected CheckBox ckbOptionallyCollapsed;
        protected OrderedChildren optionalContainer;
        protected PlaceHolder phJavaScript;
        protected HiddenField idServerStorage;
        protected Repeater CategoryRepeater;
        protected CustomValidator cv;
        protected CheckBox ckbTrackingConfirmation;
        protected Button butSave;
        protected HtmlGenericControl Text3Label;
        protected HtmlGenericControl cContentRight;
        protected HtmlGenericControl CategoryTitleLabel;
        protected Literal CategoryTitleLiteral;
        protected HtmlGenericControl CategoryTextLabel;
        protected Literal CategoriesRequired;
        protected CustomValidator CategoriesValidation;
        protected UserControl ObjCategories1;
        protected HtmlGenericControl titleSaveSuccess;
        protected Literal litSaveSuccess;
        protected HtmlGenericControl titleSaveUnSuccess;
        protected Literal litSaveUnSuccess;
        protected HtmlInputHidden hidSuccess;
        protected Button butSave2;
        protected Button butReset;
        protected HtmlGenericControl rowCountryConfirm;
        protected HtmlInputCheckBox chkCountryConfirm;
        protected Label CountryConfirmLabel;
        protected Literal lblCountryConfirm;
        protected CustomValidator CountryConfirmValidation;
        protected Literal CountryConfirmScript;
        protected HtmlGenericControl titleSaveSuccessReset;
        protected Literal litSaveSuccessReset;
        protected HtmlGenericControl titleSendDoiEmailSuccess;
        protected Literal litSendDoiEmailSuccess;
        protected HtmlGenericControl cModalConfirmStatus2;
        protected Literal ltModalConfirm;
        protected HtmlGenericControl cModalError;
        protected Literal ltModalError;
        protected HtmlGenericControl cModalSaved;
        protected Literal ltModalSaved;
        protected Literal ScriptPostSearch;
    }
}
