/*
 * Shows a contact's stored address and profile data in an editable form and writes changes back to
 * that contact. Page_Init fixes the form ID and may swap the salutation drop-down for a radio
 * list. Page_Load loads labels, logs a delivery click and loads the contact. It then sets row
 * visibility, fills lists and values on the first request and switches validators per field.
 * FormularID, _isPostalCitySeparated, DSVisibleFields and the mandatory-field strings are shared
 * state filled in that order, and later steps read them. butSave_Click revalidates, rejects a
 * duplicate email, copies every control into the Contact, saves it and marks the rows of failing
 * fields.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Drawing;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Contact.UI.Controls;
using Renmenex.Utility;
using Renmenex.MessageHandler;
using Renmenex.Notification;
using Renmenex.SessionState;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Many methods here find controls by building IDs from a form-field name. A field named X is
    /// therefore expected as "rowX" with "lblX", "txbX" or "ddlX", "rfvX" and "rvaX" beside it, and
    /// a control that breaks this naming is silently skipped.
    /// </summary>
    public class NLAddress : System.Web.UI.UserControl
    {
        #region Declarations
        #region Content Update und Contact Objekte
        /// <summary>
        /// Label set that Page_Load reloads by name several times; each block of Fields lookups
        /// reads the set loaded just before it. Page_Load leaves it on the "nl_address_B_" set, and
        /// that is the set butSave_Click reads for the duplicate-email message.
        /// </summary>
        protected Renmenex.ContentUpdate.Field CULabelling;
        /// <summary>
        /// Loaded in Page_Load from ContactID. setFormContent reads it into the controls and
        /// setContactContent writes the edited values back before Save.
        /// </summary>
        protected Renmenex.Contact.Contact Contact;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Languages CULanguages;
        /// <summary>
        /// Field captions in the form language. The same text feeds labels, placeholders, tooltips
        /// and validator messages, with any "*" stripped for messages.
        /// </summary>
        protected Renmenex.Contact.Labelling DBLabelling;
        /// <summary>
        /// Per-field required messages, used only by the validators added at runtime;
        /// DefaultRequiredFieldMessage is passed as the fallback with each lookup.
        /// </summary>
        protected ValidationLabelling ValLabelling;
        /// <summary>
        /// Source of the visible, obligatory and hidden field tables for a form ID.
        /// </summary>
        protected Renmenex.Contact.Formfield Formfield;
        #endregion Content Update und Contact Objekte

        #region UserContols
        protected System.Web.UI.WebControls.RangeValidator rvaSalutationID;
        /// <summary>
        /// Introductory text chosen by iShowText in Page_Load and hidden when that text is empty.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
        /// <summary>
        /// Wrapper around MessageLabel; hidden on every load and shown again only after a save
        /// attempt that passed page validation.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl MessageInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MessageLabel;
        protected System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
        /// <summary>
        /// Holds the server-only character-check validators that setVisible creates per text field.
        /// They are rebuilt on every request, so posted values are checked on postback too.
        /// </summary>
        protected System.Web.UI.WebControls.PlaceHolder phForValidator;
        /// <summary>
        /// Receives the list of visible row IDs in the order the form-field table returns them.
        /// </summary>
        protected OrderedChildren orderedContainer;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowEmail;
        protected System.Web.UI.WebControls.Label EmailLabel;
        protected System.Web.UI.WebControls.Literal lblEmail;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvEmail;
        protected System.Web.UI.WebControls.RegularExpressionValidator revEmail;
        protected System.Web.UI.WebControls.TextBox txbEmail;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMailFormatID;
        protected System.Web.UI.WebControls.Label MailFormatIDLabel;
        protected System.Web.UI.WebControls.Literal lblMailFormatID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvMailFormatID;
        protected System.Web.UI.WebControls.RangeValidator rvaMailFormatID;
        protected System.Web.UI.WebControls.DropDownList ddlMailFormatID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSalutationID;
        protected System.Web.UI.WebControls.Literal lblSalutationID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSalutationID;
        protected System.Web.UI.WebControls.DropDownList ddlSalutationID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowTitleID;
        protected System.Web.UI.WebControls.Label TitleIDLabel;
        protected System.Web.UI.WebControls.Literal lblTitleID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvTitleID;
        protected System.Web.UI.WebControls.RangeValidator rvaTitleID;
        protected System.Web.UI.WebControls.DropDownList ddlTitleID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSurName;
        protected System.Web.UI.WebControls.Label SurNameLabel;
        protected System.Web.UI.WebControls.Literal lblSurName;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSurName;
        protected System.Web.UI.WebControls.TextBox txbSurName;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowFirstName;
        protected System.Web.UI.WebControls.Label FirstNameLabel;
        protected System.Web.UI.WebControls.Literal lblFirstName;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvFirstName;
        protected System.Web.UI.WebControls.TextBox txbFirstName;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrMiddleName;
        protected System.Web.UI.WebControls.Label MiddleNameLabel;
        protected System.Web.UI.WebControls.Literal lbladrMiddleName;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrMiddleName;
        protected System.Web.UI.WebControls.TextBox txbadrMiddleName;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCompany;
        protected System.Web.UI.WebControls.Label CompanyLabel;
        protected System.Web.UI.WebControls.Literal lblCompany;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCompany;
        protected System.Web.UI.WebControls.TextBox txbCompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPositionID;
        protected System.Web.UI.WebControls.Label PositionIDLabel;
        protected System.Web.UI.WebControls.Literal lblPositionID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPositionID;
        protected System.Web.UI.WebControls.RangeValidator rvaPositionID;
        protected System.Web.UI.WebControls.DropDownList ddlPositionID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrJob_position;
        protected System.Web.UI.WebControls.Label PositionLabel;
        protected System.Web.UI.WebControls.Literal lbladrJob_position;
        protected System.Web.UI.WebControls.RequiredFieldValidator rvaadrJob_position;
        protected System.Web.UI.WebControls.TextBox txbadrJob_position;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowJobID;
        protected System.Web.UI.WebControls.Label JobIDLabel;
        protected System.Web.UI.WebControls.Literal lblJobID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvJobID;
        protected System.Web.UI.WebControls.RangeValidator rvaJobID;
        protected System.Web.UI.WebControls.DropDownList ddlJobID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrJob;
        protected System.Web.UI.WebControls.Label JobLabel;
        protected System.Web.UI.WebControls.Literal lbladrJob;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrJob;
        protected System.Web.UI.WebControls.TextBox txbadrJob;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowBranchID;
        protected System.Web.UI.WebControls.Label BranchIDLabel;
        protected System.Web.UI.WebControls.Literal lblBranchID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvBranchID;
        protected System.Web.UI.WebControls.RangeValidator rvaBranchID;
        protected System.Web.UI.WebControls.DropDownList ddlBranchID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrBranch;
        protected System.Web.UI.WebControls.Label BranchLabel;
        protected System.Web.UI.WebControls.Literal lbladrBranch;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrBranch;
        protected System.Web.UI.WebControls.TextBox txbadrBranch;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowInvestorTypeID;
        protected System.Web.UI.WebControls.Label InvestorTypeIDLabel;
        protected System.Web.UI.WebControls.Literal lblInvestorTypeID;
        protected System.Web.UI.WebControls.RangeValidator rvaInvestorTypeID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvInvestorTypeID;
        protected System.Web.UI.WebControls.DropDownList ddlInvestorTypeID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrInvestorType;
        protected System.Web.UI.WebControls.Label InvestorTypeLabel;
        protected System.Web.UI.WebControls.Literal lbladrInvestorType;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrInvestorType;
        protected System.Web.UI.WebControls.TextBox txtadrInvestorType;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowEmployeeID;
        protected System.Web.UI.WebControls.Label EmployeeIDLabel;
        protected System.Web.UI.WebControls.Literal lblEmployeeID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvEmployeeID;
        protected System.Web.UI.WebControls.RangeValidator rvaEmployeeID;
        protected System.Web.UI.WebControls.DropDownList ddlEmployeeID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrEmployee;
        protected System.Web.UI.WebControls.Label EmployeeLabel;
        protected System.Web.UI.WebControls.Literal lbladrEmployee;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrEmployee;
        protected System.Web.UI.WebControls.TextBox txbadrEmployee;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowDepartementID;
        protected System.Web.UI.WebControls.Label DepartementIDLabel;
        protected System.Web.UI.WebControls.Literal lblDepartementID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvDepartementID;
        protected System.Web.UI.WebControls.RangeValidator rvaDepartementID;
        protected System.Web.UI.WebControls.DropDownList ddlDepartementID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDepartement;
        protected System.Web.UI.WebControls.Label DepartementLabel;
        protected System.Web.UI.WebControls.Literal lbladrDepartement;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrDepartement;
        protected System.Web.UI.WebControls.TextBox txbadrDepartement;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowDateOfBirth;
        protected System.Web.UI.WebControls.Label DateOfBirthLabel;
        protected System.Web.UI.WebControls.Literal lblDateOfBirth;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvDateOfBirth;
        protected System.Web.UI.WebControls.TextBox txbDateOfBirth;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCompanyFormation;
        protected System.Web.UI.WebControls.Label CompanyFormationLabel;
        protected System.Web.UI.WebControls.Literal lblCompanyFormation;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCompanyFormation;
        protected System.Web.UI.WebControls.TextBox txbCompanyFormation;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSexID;
        protected System.Web.UI.WebControls.Label SexIDLabel;
        protected System.Web.UI.WebControls.Literal lblSexID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSexID;
        protected System.Web.UI.WebControls.RangeValidator rvaSexID;
        protected System.Web.UI.WebControls.DropDownList ddlSexID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMaritalStatusID;
        protected System.Web.UI.WebControls.Label MaritalStatusLabel;
        protected System.Web.UI.WebControls.Literal lblMaritalStatusID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvMaritalStatusID;
        protected System.Web.UI.WebControls.RangeValidator rvaMaritalStatusID;
        protected System.Web.UI.WebControls.DropDownList ddlMaritalStatusID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowAddress1;
        protected System.Web.UI.WebControls.Label Address1Label;
        protected System.Web.UI.WebControls.Literal lblAddress1;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvAddress1;
        protected System.Web.UI.WebControls.TextBox txbAddress1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowAddress2;
        protected System.Web.UI.WebControls.Label Address2Label;
        protected System.Web.UI.WebControls.Literal lblAddress2;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvAddress2;
        protected System.Web.UI.WebControls.TextBox txbAddress2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPostBox;
        protected System.Web.UI.WebControls.Label PostBoxLabel;
        protected System.Web.UI.WebControls.Literal lblPostBox;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPostBox;
        protected System.Web.UI.WebControls.TextBox txbPostBox;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCountryCode;
        protected System.Web.UI.WebControls.Label CountryLabel;
        protected System.Web.UI.WebControls.Literal lblCountryCode;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCountryCode;
        protected System.Web.UI.WebControls.RangeValidator rvaCountryCode;
        protected System.Web.UI.WebControls.DropDownList ddlCountryCode;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPostalCode;
        protected System.Web.UI.WebControls.Label PostalCodeLabel;
        protected System.Web.UI.WebControls.Literal lblPostalCode;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPostalCode;
        protected System.Web.UI.WebControls.Literal lblCity;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCity;
        /// <summary>
        /// Hosts for the required-field validators SetupValidationForEachField adds when postal
        /// code and city share one row.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl divPostalCode;
        protected System.Web.UI.WebControls.TextBox txbPostalCode;
        protected System.Web.UI.HtmlControls.HtmlGenericControl divCity;
        protected System.Web.UI.WebControls.TextBox txbCity;
        /// <summary>
        /// Separate postal code and city rows used instead of the combined row when
        /// _isPostalCitySeparated is true; their controls all carry a "1" suffix.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPostalCode1;
        protected System.Web.UI.WebControls.Label PostalCodeLabel1;
        protected System.Web.UI.WebControls.Literal lblPostalCode1;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPostalCode1;
        protected System.Web.UI.WebControls.TextBox txbPostalCode1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCity1;
        protected System.Web.UI.WebControls.Label CityLabel;
        protected System.Web.UI.WebControls.Literal lblCity1;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCity1;
        protected System.Web.UI.WebControls.TextBox txbCity1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowRegion;
        protected System.Web.UI.WebControls.Label RegionLabel;
        protected System.Web.UI.WebControls.Literal lblRegion;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvRegion;
        protected System.Web.UI.WebControls.TextBox txbRegion;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrRegionID;
        protected System.Web.UI.WebControls.Label RegionIDLabel;
        protected System.Web.UI.WebControls.Literal lbladrRegionID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrRegionID;
        protected System.Web.UI.WebControls.RangeValidator rvaadrRegionID;
        protected System.Web.UI.WebControls.DropDownList ddladrRegionID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDistrict;
        protected System.Web.UI.WebControls.Label DistrictLabel;
        protected System.Web.UI.WebControls.Literal lbladrDistrict;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrDistrict;
        protected System.Web.UI.WebControls.TextBox txbadrDistrict;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDistrictID;
        protected System.Web.UI.WebControls.Label DisctrictIDLabel;
        protected System.Web.UI.WebControls.Literal lbladrDistrictID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrDistrictID;
        protected System.Web.UI.WebControls.RangeValidator rvaadrDistrictID;
        protected System.Web.UI.WebControls.DropDownList ddladrDistrictID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPhone;
        protected System.Web.UI.WebControls.Label Phone1Label;
        protected System.Web.UI.WebControls.Literal lblPhone;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPhone;
        protected System.Web.UI.WebControls.TextBox txbPhone;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPhoneCompany;
        protected System.Web.UI.WebControls.Label Phone2Label;
        protected System.Web.UI.WebControls.Literal lblPhoneCompany;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPhoneCompany;
        protected System.Web.UI.WebControls.TextBox txbPhoneCompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone3;
        protected System.Web.UI.WebControls.Label Phone3Label;
        protected System.Web.UI.WebControls.Literal lbladrPhone3;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrPhone3;
        protected System.Web.UI.WebControls.TextBox txbadrPhone3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone4;
        protected System.Web.UI.WebControls.Label Phone4Label;
        protected System.Web.UI.WebControls.Literal lbladrPhone4;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrPhone4;
        protected System.Web.UI.WebControls.TextBox txbadrPhone4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone5;
        protected System.Web.UI.WebControls.Label Phone5Label;
        protected System.Web.UI.WebControls.Literal lbladrPhone5;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrPhone5;
        protected System.Web.UI.WebControls.TextBox txbadrPhone5;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMobile;
        protected System.Web.UI.WebControls.Label MobileLabel;
        protected System.Web.UI.WebControls.Literal lblMobile;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvMobile;
        protected System.Web.UI.WebControls.TextBox txbMobile;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowFax;
        protected System.Web.UI.WebControls.Label FaxLabel;
        protected System.Web.UI.WebControls.Literal lblFax;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvFax;
        protected System.Web.UI.WebControls.TextBox txbFax;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrEmail2;
        protected System.Web.UI.WebControls.Label Email2Label;
        protected System.Web.UI.WebControls.Literal lbladrEmail2;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrEmail2;
        protected System.Web.UI.WebControls.TextBox txbadrEmail2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowWeb;
        protected System.Web.UI.WebControls.Label WebLabel;
        protected System.Web.UI.WebControls.Literal lblWeb;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvWeb;
        protected System.Web.UI.WebControls.TextBox txbWeb;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrWeb2;
        protected System.Web.UI.WebControls.Label Web2Label;
        protected System.Web.UI.WebControls.Literal lbladrWeb2;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrWeb2;
        protected System.Web.UI.WebControls.TextBox txbadrWeb2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPassword;
        protected System.Web.UI.WebControls.Label PasswordLabel;
        protected System.Web.UI.WebControls.Literal lblPassword;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPassword;
        protected System.Web.UI.WebControls.TextBox txbPassword;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowLanguageID;
        protected System.Web.UI.WebControls.Label LanguageIDLabel;
        protected System.Web.UI.WebControls.Literal lblLanguageID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvLanguageID;
        protected System.Web.UI.WebControls.RangeValidator rvaLanguageID;
        protected System.Web.UI.WebControls.DropDownList ddlLanguageID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement1;
        protected System.Web.UI.WebControls.Label Supplement1Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement1;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplement1;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement2;
        protected System.Web.UI.WebControls.Label Supplement2Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement2;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplement2;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement3;
        protected System.Web.UI.WebControls.Label Supplement3Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement3;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplement3;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement4;
        protected System.Web.UI.WebControls.Label Supplement4Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement4;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplement4;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement5;
        protected System.Web.UI.WebControls.Label Supplement5Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement5;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplement5;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement5;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID1;
        protected System.Web.UI.WebControls.Label SupplementID1Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID1;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplementID1;
        protected System.Web.UI.WebControls.RangeValidator rvaadrSupplementID1;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID2;
        protected System.Web.UI.WebControls.Label SupplementID2Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID2;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplementID2;
        protected System.Web.UI.WebControls.RangeValidator rvaadrSupplementID2;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID3;
        protected System.Web.UI.WebControls.Label SupplementID3Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID3;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplementID3;
        protected System.Web.UI.WebControls.RangeValidator rvaadrSupplementID3;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID4;
        protected System.Web.UI.WebControls.Label SupplementID4Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID4;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvadrSupplementID4;
        protected System.Web.UI.WebControls.RangeValidator rvaadrSupplementID4;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowComment;
        protected System.Web.UI.WebControls.Label CommentLabel;
        protected System.Web.UI.WebControls.Literal lblComment;
        /// <summary>
        /// Extra row shown or hidden together with rowComment, because setVisibleFields toggles
        /// both the "row" and the "addrow" ID of a field.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl addrowComment;
        protected System.Web.UI.WebControls.TextBox txbComment;
        /// <summary>
        /// Bound to Contact.TrackingConfirmation; a null stored value shows as unchecked.
        /// </summary>
        protected System.Web.UI.WebControls.CheckBox ckbTrackingConfirmation;
        protected System.Web.UI.WebControls.Button butSave;
        protected System.Web.UI.WebControls.Button butClear;
        #endregion UserContols

        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        #region Datasets
        protected DataSet DSContact;
        /// <summary>
        /// DSVisibleFields is kept because FieldIsRequired searches it for form-field IDs.
        /// setVisible fills it on every request before any FieldIsRequired call.
        /// </summary>
        protected DataSet DSVisibleFields, DSObligatoryFields,DSHiddenFields;
        #endregion Datasets

        #region Public Values
        /// <summary>
        /// Language code for every label, list and container lookup; it is read as early as
        /// Page_Init, so it must be set before Init.
        /// </summary>
        public int FormLang;
        /// <summary>
        /// Form ID as text. Page_Load converts it into FormularID and also appends it to the
        /// container names, so it must be numeric; a null string converts to 0.
        /// </summary>
        public string FormLabel;
        /// <summary>
        /// Whichever delivery ID passes its check decides which click gets logged on the first
        /// load. NLDeliveryID also triggers the change count after a save whenever it is not an
        /// empty string.
        /// </summary>
        public string NLDeliveryID;
        public string NotificationDeliveryID;
        /// <summary>
        /// ID of the contact to edit, kept as text. It is converted with Convert.ToInt32 for
        /// loading and passed as a SQL parameter in the topic queries.
        /// </summary>
        public string ContactID;
        public string ContactHash = "";
        /// <summary>
        /// Built in Page_Init from the data-security container of this form, so the host can read
        /// it before Page_Load runs.
        /// </summary>
        public DataSecurityProtection DataSecurityProtection;
        #endregion Values

        #region Various
        /// <summary>
        /// Set twice: Page_Init takes it from the query string while it is still 0, and Page_Load
        /// then replaces it with FormLabel. Cached flags first read in Page_Init, such as
        /// UseRadioForSalutation, keep the value computed with the Init ID.
        /// </summary>
        protected int FormularID;
        protected System.Web.UI.HtmlControls.HtmlTable tblPerson;
        /// <summary>
        /// Tooltip suffix appended to field captions on mandatory controls; filled from
        /// "AdviceToolTipLabel" in Page_Load.
        /// </summary>
        protected string Required;
        /// <summary>
        /// When true, postal code and city are read and written through txbPostalCode1 and txbCity1
        /// and their own rows instead of the combined row. It is computed in Page_Load before
        /// anything that branches on it.
        /// </summary>
        private bool _isPostalCitySeparated;

        /// <summary>
        /// 0 shows the "TextLabel" intro, 1 shows the "TextLabelMandatory" intro, and any other
        /// value hides the intro.
        /// </summary>
        public int iShowText = 0;
        #endregion Various

        #endregion Declarations

        #region Events

        #region Page_Init
        /// <summary>
        /// Runs on every request, so the radio list added here is rebuilt each time and takes part
        /// in view state and posted-data loading like the markup controls.
        /// </summary>
        protected void Page_Init(object sender, EventArgs e)
		{
            // Example: "?fo=7&fi=3" gives 7, "?fi=3" gives 3, and no parameter gives 1. A
            // non-numeric value makes Convert.ToInt32 throw.
            if (FormularID == 0)
            {
                if (string.IsNullOrEmpty(Request.QueryString["fo"]))
                {
                    FormularID = Convert.ToInt32(Utility.GetQueryString("fi", "1"));
                }
                else
                {
                    FormularID = Convert.ToInt32(Utility.GetQueryString("fo", "1"));
                }
            }
            // UseRadioForSalutation reads FormularID, so the ID must be fixed first. The radio
            // list reuses the ID "ddlSalutationID", so lookups through rowSalutationID.FindControl
            // return it. The ddlSalutationID field still points at the removed drop-down, which
            // InitLists keeps binding and GetSalutationId uses as fallback.
            if (UseRadioForSalutation)
            {
                // we don't want the ddl
                DropDownList ddlSalutationID = rowSalutationID.FindControl("ddlSalutationID") as DropDownList;
                if (ddlSalutationID != null)
                {
                    rowSalutationID.Controls.Remove(ddlSalutationID);
                    // Values come from the "ID" column and captions from "SalutationSingular" of
                    // the Salutations source bound in InitLists. Horizontal flow layout renders
                    // the options side by side without a table.
                    RadioButtonList myRadioList = new RadioButtonList() { ID = "ddlSalutationID", CssClass = "RadioButton", DataValueField = "ID", DataTextField = "SalutationSingular", RepeatDirection = RepeatDirection.Horizontal, RepeatLayout = RepeatLayout.Flow };
                    rowSalutationID.Controls.Add(myRadioList);
                }
            }
            SetupDataSecurity(FormularID, FormLang);
		}

        /// <summary>
        /// Loads the "nl_profile_data_security_protection_" container for the form and wraps it in
        /// a DataSecurityProtection object that the host reads through the public field.
        /// </summary>
        private void SetupDataSecurity(int formularID, int formLang)
        {
            Renmenex.ContentUpdate.Container dataSecurityCU = new Renmenex.ContentUpdate.Container() { LanguageCode = FormLang };
            dataSecurityCU.LoadByName("nl_profile_data_security_protection_" + formularID);
            DataSecurityProtection = new DataSecurityProtection(dataSecurityCU);
        }

		#endregion Page_Init

        #region Page_Load
        /// <summary>
        /// Does nothing while the control is hidden. The steps run in a fixed order: labels and
        /// delivery logging, contact load, separation flag, visibility (which fills
        /// DSVisibleFields), then first-request lists, values and mandatory markers. The mandatory
        /// extras and per-field validators come last, because both need DSVisibleFields.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
		{
			if (Visible)
			{
                #region Preload Objects
                // Fresh objects per request; the Labelling created here is replaced a few lines
                // below by the language-specific one.
                CULabelling = new Renmenex.ContentUpdate.Field();
                Contact = new Renmenex.Contact.Contact();
                CULanguage = new Renmenex.ContentUpdate.Language();
                CULanguages = new Renmenex.ContentUpdate.Languages();
				DBLabelling = new Renmenex.Contact.Labelling();
				Formfield = new Renmenex.Contact.Formfield();
				#endregion Preload Objects

				// FormLabel overrides whatever Page_Init took from the query string, and all later
				// container names use this value.
				FormularID = Convert.ToInt32(FormLabel);
				CULabelling.LanguageCode = FormLang;
                DBLabelling = new Renmenex.Contact.Labelling(FormLang.ToString());
                ValLabelling = new ValidationLabelling(FormularID, FormLang);

                // Only one kind of delivery click is logged: newsletter first, and notification
                // only if the newsletter ID fails its check. Logging happens only on a
                // non-postback request, so postbacks from this form are not counted again.
                if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
                {
                    CULabelling.LoadByName("nl_common_A_" + FormLabel);
                    // ist es die Erstanzeige, oder Anzeige nach Update ?
                    if (!Page.IsPostBack) Utility.SaveDeliveryClick(NLDeliveryID, "-10", ContactID, "101", CULabelling.Fields["Address"].Value,Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));
                }
                else if (UtilityCheck.CheckNotificationDeliveryID(NotificationDeliveryID))
                {
                    CULabelling.LoadByName("nl_common_A_" + FormLabel);
                    // ist es die Erstanzeige, oder Anzeige nach Update ?
                    if (!Page.IsPostBack)
                    {
                        // A ContactID that is not a number is logged as 0, while the notification
                        // ID is parsed with int.Parse and throws if it is not numeric.
                        int contactID = 0;
                        int.TryParse(ContactID, out contactID);
                        Utility.SaveNotificationDeliveryClick(int.Parse(NotificationDeliveryID), contactID);
                    }
                }

                // UseChangeRequestApproval reads its container on every access; the same flag is
                // read again for Save.
                Contact.Load(Convert.ToInt32(ContactID), UseChangeRequestApproval);

                CULabelling.LoadByName("nl_address_A_" + FormLabel);

                if (iShowText == 0)
                    TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
                else if (1 == iShowText)
                {
                    TextLabel.InnerHtml = CULabelling.Fields["TextLabelMandatory"].Value;
                }
                else
                    TextLabel.InnerHtml = "";
                // Hides the element when the chosen text is empty, so a blank label leaves no
                // empty block.
                TextLabel.Visible = (TextLabel.InnerHtml != "");

                // Later label lookups, including the duplicate-email message in butSave_Click,
                // read this "nl_address_B_" set.
                CULabelling.LoadByName("nl_address_B_" + FormLabel);

                // Caption and tooltip of each button are converted through EditorReplaceUmlaut
                // with the same arguments.
                butSave.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);
                butSave.ToolTip = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);
                butClear.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);
                butClear.ToolTip = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);

                MessageLabel.InnerHtml = CULabelling.Fields["InformationSaveLabel"].Value;
                ValidationSummary1.HeaderText = CULabelling.Fields["AdviceHeaderLabel"].Value;
                // Must be set before setObligatoryFields and SetAdditionalMandatoryFields, which
                // append it to tooltips.
                Required = CULabelling.Fields["AdviceToolTipLabel"].Value;
                revEmail.ErrorMessage = CULabelling.Fields["AdviceEmailLabel"].Value;

                // Must be computed before setVisible, setFormContent and the validator setup,
                // which all branch on it. It is a plain field, so it is recomputed on each
                // request.
                _isPostalCitySeparated = getIsSeparatePostalCity();

                // Runs on every request, not only the first. It recreates the character-check
                // validators and the row order, and it fills DSVisibleFields for FieldIsRequired.
                setVisible(FormularID);
                if (!Page.IsPostBack)
                {
                    // Lists are bound before setFormContent so that the stored values have items
                    // to select; on postbacks the lists are not rebound.
                    InitLists();
                    setFormContent(ContactID.ToString());

                    // Mandatory markers are applied here only on the first request, and
                    // butSave_Click reapplies them on a save postback. At this point
                    // MandatoryFormFields is still empty, because InitMandatoryValues runs only
                    // inside IsBigValidation below.
                    setObligatoryFields(FormularID);
                    setHiddenFields(FormularID);
                }
                // IsBigValidation also fills FlexibleField and MandatoryFormFields, which
                // FieldIsRequired inside SetAdditionalMandatoryFields depends on.
                if (IsBigValidation())
                {
                    SetAdditionalMandatoryFields();
                }
                // Runs after the extra mandatory fields, so both may add validators to the same
                // row. Because both insert at index 0, the validators added here end up before the
                // earlier ones.
                SetupValidationForEachField(FormularID);
                // Hidden on every load; only butSave_Click shows it again, after a valid postback.
                MessageInfo.Visible = false;
			}
		}
        /// <summary>
        /// Makes a fixed set of core fields mandatory when a selected topic demands the big
        /// validation; FieldIsRequired narrows that set only when flexible mandatory fields are on.
        /// Each block enables the validator and builds the message from the caption. The asterisk
        /// and the validation style are added only when the validator was still off. Text and
        /// ForeColor are reset so that the look comes from CssClass rather than the default red.
        /// </summary>
        private void SetAdditionalMandatoryFields()
        {
            // Each cast throws if a control with that ID has another type. A missing control gives
            // null, and its block below is skipped.
            RequiredFieldValidator rfvSalutationID = (RequiredFieldValidator)FindControl("rfvSalutationID");
            RequiredFieldValidator rfvSurName = (RequiredFieldValidator)FindControl("rfvSurName");
            RequiredFieldValidator rfvFirstName = (RequiredFieldValidator)FindControl("rfvFirstName");
            RequiredFieldValidator rfvAddress1 = (RequiredFieldValidator)FindControl("rfvAddress1");
            RangeValidator rvaCountryCode = (RangeValidator)FindControl("rvaCountryCode");
            RequiredFieldValidator rfvPostalCode = (RequiredFieldValidator)FindControl("rfvPostalCode");
            RequiredFieldValidator rfvCity = (RequiredFieldValidator)FindControl("rfvCity");

            // In separated mode the validators of the separate postal code and city rows are used
            // instead.
            if (_isPostalCitySeparated)
            {
                rfvPostalCode = (RequiredFieldValidator)FindControl("rfvPostalCode1");
                rfvCity = (RequiredFieldValidator)FindControl("rfvCity1");
            }

            if (rfvSalutationID != null && FieldIsRequired("SalutationID"))
            {
                if (!rfvSalutationID.Enabled)
                {
                    Literal lblSalutationID = (Literal)FindControl("lblSalutationID");
                    if (lblSalutationID != null)
                    {
                        // The exact span markup is searched, so a second pass does not add another
                        // asterisk.
                        if (lblSalutationID.Text.IndexOf("<span class=\"validation\">*</span>") < 0)
                            lblSalutationID.Text += "<span class=\"validation\">*</span>";
                    }
                }
                rfvSalutationID.Enabled = true;
                // The message is the caption without asterisks. Example: a caption "Salutation *"
                // gives the message "Salutation ".
                rfvSalutationID.ErrorMessage = DBLabelling.GetString("SalutationID").Replace("*", "");
                rfvSalutationID.Text = "";
                rfvSalutationID.ForeColor = Color.Empty;
                AddFlexibleValidator("rowSalutation");
            }

            if (rfvSurName != null && FieldIsRequired("SurName"))
            {
                if (!rfvSurName.Enabled)
                {
                    Literal lblSurName = (Literal)FindControl("lblSurName");
                    if (lblSurName != null)
                    {
                        if (lblSurName.Text.IndexOf("<span class=\"validation\">*</span>") < 0)
                            lblSurName.Text += "<span class=\"validation\">*</span>";
                    }
                    TextBox txbSurName = (TextBox)FindControl("txbSurName");
                    if (txbSurName != null) txbSurName.CssClass = "validation";
                }
                rfvSurName.Enabled = true;
                rfvSurName.ErrorMessage = DBLabelling.GetString("SurName").Replace("*", "");
                // CssClass and ToolTip mark the validator itself; the text box gets the
                // "validation" class only when the validator was switched on here.
                rfvSurName.CssClass = "validation";
                rfvSurName.ToolTip = DBLabelling.GetString("SurName").Replace("*", "") + Required;
                rfvSurName.Text = "";
                rfvSurName.ForeColor = Color.Empty;
                AddFlexibleValidator("SurName");
            }
            if (rfvFirstName != null && FieldIsRequired("FirstName"))
            {
                if (!rfvFirstName.Enabled)
                {
                    Literal lblFirstName = (Literal)FindControl("lblFirstName");
                    if (lblFirstName != null)
                    {
                        if (lblFirstName.Text.IndexOf("<span class=\"validation\">*</span>") < 0)
                            lblFirstName.Text += "<span class=\"validation\">*</span>";
                    }
                    TextBox txbFirstName = (TextBox)FindControl("txbFirstName");
                    if (txbFirstName != null) txbFirstName.CssClass = "validation";
                }
                rfvFirstName.Enabled = true;
                rfvFirstName.ErrorMessage = DBLabelling.GetString("FirstName").Replace("*", "");
                rfvFirstName.CssClass = "validation";
                rfvFirstName.ToolTip = DBLabelling.GetString("FirstName").Replace("*", "") + Required;
                rfvFirstName.Text = "";
                rfvFirstName.ForeColor = Color.Empty;
                AddFlexibleValidator("FirstName");
            }

            if (rfvAddress1 != null && FieldIsRequired("Address1"))
            {
                if (!rfvAddress1.Enabled)
                {
                    Literal lblAddress1 = (Literal)FindControl("lblAddress1");
                    if (lblAddress1 != null)
                    {
                        if (lblAddress1.Text.IndexOf("<span class=\"validation\">*</span>") < 0)
                            lblAddress1.Text += "<span class=\"validation\">*</span>";
                    }
                    TextBox txbAddress1 = (TextBox)FindControl("txbAddress1");
                    if (txbAddress1 != null) txbAddress1.CssClass = "validation";

                }
                rfvAddress1.Enabled = true;
                rfvAddress1.ErrorMessage = DBLabelling.GetString("Address1").Replace("*", "");
                rfvAddress1.CssClass = "validation";
                rfvAddress1.ToolTip = DBLabelling.GetString("Address1").Replace("*", "") + Required;
                rfvAddress1.Text = "";
                rfvAddress1.ForeColor = Color.Empty;
                AddFlexibleValidator("Address1");
            }
            // Country is chosen from a list, so its range validator is the one enabled and styled.
            if (rvaCountryCode != null && FieldIsRequired("CountryCode"))
            {
                if (!rvaCountryCode.Enabled)
                {
                    Literal lblCountryCode = (Literal)FindControl("lblCountryCode");
                    if (lblCountryCode != null)
                    {
                        if (lblCountryCode.Text.IndexOf("<span class=\"validation\">*</span>") < 0)
                            lblCountryCode.Text += "<span class=\"validation\">*</span>";
                    }
                    TextBox txbCountryCode = (TextBox)FindControl("txbCountryCode");
                    if (txbCountryCode != null) txbCountryCode.CssClass = "validation";
                }
                rvaCountryCode.Enabled = true;
                rvaCountryCode.ErrorMessage = DBLabelling.GetString("CountryCode").Replace("*", "");
                rvaCountryCode.CssClass = "validation";
                rvaCountryCode.ToolTip = DBLabelling.GetString("CountryCode").Replace("*", "") + Required;
                rvaCountryCode.Text = "";
                rvaCountryCode.ForeColor = Color.Empty;
                AddFlexibleValidator("CountryCode");
            }
            // Postal code and city use the narrower "SmallValidation" and "MiddleValidation"
            // styles in the combined row, and the plain "validation" style in separated mode, for
            // both the box and the validator.
            if (rfvPostalCode != null && FieldIsRequired("PostalCode"))
            {
                if (!rfvPostalCode.Enabled)
                {
                    Literal lblPostalCode = (Literal)FindControl("lblPostalCode");
                    if (_isPostalCitySeparated) lblPostalCode = (Literal)FindControl("lblPostalCode1");
                    if (lblPostalCode != null)
                    {
                        if (lblPostalCode.Text.IndexOf("<span class=\"validation\">*</span>") < 0)
                            lblPostalCode.Text += "<span class=\"validation\">*</span>";
                    }
                    TextBox txbPostalCode = (TextBox)FindControl("txbPostalCode");
                    if (_isPostalCitySeparated)
                    {
                        txbPostalCode = (TextBox)FindControl("txbPostalCode1");
                        if (txbPostalCode != null)
                        {
                            txbPostalCode.CssClass = "validation";
                        }
                    }
                    else
                        if (txbPostalCode != null) txbPostalCode.CssClass = "SmallValidation";
                }
                rfvPostalCode.Enabled = true;
                rfvPostalCode.ErrorMessage = DBLabelling.GetString("PostalCode").Replace("*", "");
                rfvPostalCode.ToolTip = DBLabelling.GetString("PostalCode").Replace("*", "") + Required;
                rfvPostalCode.Text = "";
                rfvPostalCode.ForeColor = Color.Empty;
                if (_isPostalCitySeparated)
                {
                    rfvPostalCode.CssClass = "validation";
                }
                else rfvPostalCode.CssClass = "SmallValidation";
                AddFlexibleValidator("PostalCode");
            }
            if (rfvCity != null && FieldIsRequired("City"))
            {
                if (!rfvCity.Enabled)
                {
                    Literal lblCity = (Literal)FindControl("lblCity");
                    if (_isPostalCitySeparated) lblCity = (Literal)FindControl("lblCity1");
                    if (lblCity != null)
                    {
                        if (lblCity.Text.IndexOf("<span class=\"validation\">*</span>") < 0)
                            lblCity.Text += "<span class=\"validation\">*</span>";
                    }
                    TextBox txbCity = (TextBox)FindControl("txbCity");
                    if (_isPostalCitySeparated)
                    {
                        txbCity = (TextBox)FindControl("txbCity1");
                        if (txbCity != null)
                        {
                            txbCity.CssClass = "validation";
                        }
                    }
                    else
                        if (txbCity != null) txbCity.CssClass = "MiddleValidation";
                }
                rfvCity.Enabled = true;
                rfvCity.ErrorMessage = DBLabelling.GetString("City").Replace("*", "");
                rfvCity.ToolTip = DBLabelling.GetString("City").Replace("*", "") + Required;
                rfvCity.Text = "";
                rfvCity.ForeColor = Color.Empty;
                if (_isPostalCitySeparated) rfvCity.CssClass = "validation"; else rfvCity.CssClass = "MiddleValidation";
                AddFlexibleValidator("City");
            }
        }

		#endregion Page_Load

        #region Sichtbarkeit
        /// <summary>
        /// Sichtbarkeit der Felder auf dem From setzen
        /// </summary>
        /// <param name="Form">FormID</param>
        private void setVisible(int Form)
		{
			// Field list and labels are rebuilt from the visible-field table of the given form on
			// every call.
			lblEmail.Text = Form.ToString();
			// Each row carries "formfield" (the control name suffix), "visible" and
			// "formfield_id"; FieldIsRequired later reads the ID column from this same table.
			DSVisibleFields = Formfield.VisibleFields(Form);
			List<string> rows = new List<string>();
			string row = "";
			for (int row_count = 0; row_count < DSVisibleFields.Tables[0].Rows.Count; row_count++)
			{
                string originalRow = DSVisibleFields.Tables[0].Rows[row_count]["formfield"].ToString();
                row = originalRow;
                // Only visible fields enter the ordering list, in the order of the table rows.
                if (Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[row_count]["visible"]))
                {
                    // Example: with separation on, "PostalCode" is listed as "rowPostalCode1" and
                    // the rest of the loop works on "PostalCode1", while "Email" stays "rowEmail".
                    // The comparison ignores case.
                    if (_isPostalCitySeparated)
                    {
                        if (("row" + row).ToUpper().Equals("rowPostalCode".ToUpper()) || ("row" + row).ToUpper().Equals("rowCity".ToUpper()))
                        {
                            rows.Add("row" + row + "1");
                            row = row + "1";
                        }
                        else
                            rows.Add("row" + row);
                    }
                    else rows.Add("row" + row);
                    // The placeholder uses the caption of the unmapped name, since captions are
                    // stored without the "1" suffix.
                    TextBox registeredTxb = (TextBox)FindControl("txb" + row);
                    if (registeredTxb != null && UsePlaceHolderForTextField) 
                        registeredTxb.Attributes.Add("placeholder", DBLabelling.GetString(originalRow));
                }
                
				// Called for hidden fields too, so their rows are switched off; a hidden
				// PostalCode or City keeps its unmapped name here.
				setVisibleFields(row, Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[row_count]["visible"]));
				// Looks up the text box by the unmapped name, so in separated mode the character
				// check is attached to txbPostalCode and txbCity.
				TextBox txb = (TextBox)FindControl("txb" + originalRow);
				if (txb != null)
				{
					RangeValidator rav = (RangeValidator)FindControl("rav" + originalRow);
					RegularExpressionValidator regVal = (RegularExpressionValidator)FindControl("regVal_" + originalRow);
					// Skipped when a validator with that ID already exists, so a second call in
					// the same request does not add a duplicate ID.
					if (rav == null && regVal == null)
					{
						RegularExpressionValidator txbRegVal = new RegularExpressionValidator();
						txbRegVal.ID = "regVal_" + originalRow;
						txbRegVal.ControlToValidate = "txb" + originalRow;
						// Rejects any value containing <, > or a double quote. A
						// RegularExpressionValidator does not check empty input, so optional
						// fields stay valid. Example: "Smith" passes, "Smith<b>" fails.
						txbRegVal.ValidationExpression = @"^[^<>""]+$";
						txbRegVal.ErrorMessage = originalRow;
						// With Display None and no client script, a failure shows only in the
						// validation summary (when it is enabled) under the raw field name, and in
						// the row marking done by butSave_Click.
						txbRegVal.Display = ValidatorDisplay.None;
						txbRegVal.ForeColor = Color.Empty;
						txbRegVal.EnableClientScript = false;
						phForValidator.Controls.Add(txbRegVal);
					}
				}

			}
            // Handed over as a list of row IDs; hidden rows are absent from it.
            orderedContainer.OrderedControlName = rows;
		}
        /// <summary>
        /// Decides whether the core fields of SetAdditionalMandatoryFields become mandatory. It
        /// returns true when any topic ID in CatSaveMandatoryFormField is among the selected
        /// topics. Selected topics come from the posted "CatTopicID" list or, when nothing is
        /// posted, from the contact's checked topic rows. Example: posted "3,9" with
        /// CatSaveMandatoryFormField {"9"} gives true.
        /// </summary>
        private bool IsBigValidation()
        {
            // Fills FlexibleField, MandatoryFormFields and CatSaveMandatoryFormField first; the
            // loop below and FieldIsRequired read them.
            InitMandatoryValues();
            string[] catVals = new string[0];
            string catID = Utility.GetFormRequest("CatTopicID", string.Empty);
            // A posted list is split on commas with empty entries dropped, so ",3,,9," gives
            // {"3","9"}. Entries are compared as strings without trimming, so " 9" would not match
            // "9".
            if (catID == string.Empty)
            {
                
                SqlParameter [] param = new SqlParameter[1];
                param[0] = new SqlParameter("@ContactID", ContactID);
                string sql = "select fk_categories_topics_id from NL_CONTACT_CATEGORIES_TOPICS where fk_contact_id = @ContactID AND Checked = 1";
                DataSet ds = DB.GetDataset(sql, param);
                // With no table returned, catVals stays empty and the result is false.
                if (ds.Tables.Count > 0)
                    catVals = Array.ConvertAll<DataRow, string>(ds.Tables[0].Select(), row => row["fk_categories_topics_id"].ToString());
            }
            else
                catVals = catID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string val in CatSaveMandatoryFormField)
            {
                if (Array.IndexOf(catVals, val) >= 0) return true;
            }
            return false;

        }
		/// <summary>
		/// Sets the caption of a field and shows or hides its "row" and optional "addrow"
		/// containers. Any exception, such as a label ID that is not a Literal, is swallowed, so
		/// one bad field does not stop the loop in setVisible.
		/// </summary>
		private void setVisibleFields(string row, bool visible)
		{
			try
			{
                string row2 = row;
                // Separate rows "City1" and "PostalCode1" take the caption of the base field;
                // removing every "1" is enough for these two names.
                if (row.ToLower() == "city1" || row.ToLower() == "postalcode1") row2 = row.Replace("1", "");
				Literal lbl = (Literal)FindControl("lbl" + row);
                if (lbl != null) lbl.Text = DBLabelling.GetString(row2);
				Control rowControl = FindControl("row" + row);
				if (rowControl != null) rowControl.Visible = visible;
				rowControl = FindControl("addrow" + row);
				if (rowControl != null) rowControl.Visible = visible;
			}
			catch { }
        }
		#endregion Sichtbarkeit

        #region Pflichtfelder
        /// <summary>
        /// Public entry for reapplying mandatory markers after Page_Load; with true it reruns the
        /// per-field pass for FormularID. Page.Validate always runs afterwards, so IsValid of every
        /// validator reflects the enabled set just applied, which butSave_Click then uses to mark
        /// rows.
        /// </summary>
        public void setObligatoryFields(bool checkBigVal)
        {
            if (checkBigVal)
            {
                setObligatoryFields(FormularID);
            }
            Page.Validate();
        }

		/// <summary>
		/// Walks every field of the form and switches its required and range validators on or off,
		/// and sets captions, tooltips and validation styles to match.
		/// </summary>
		private void setObligatoryFields(int formular)
		{
			// Rows carry "formfield", "obligatory" and "formfield_id".
			DSObligatoryFields = Formfield.ObligatoryFields(formular);
			for (int row_count = 0; row_count < DSObligatoryFields.Tables[0].Rows.Count; row_count++)
			{
				string row = DSObligatoryFields.Tables[0].Rows[row_count]["formfield"].ToString();

				// A field is mandatory when its "obligatory" column is true, or when a non-empty
				// CatTopicID was posted and MandatoryFormFields lists the field ID. Example:
				// MandatoryFormFields ",4,11," and formfield_id 4 searches ",4," and matches,
				// while ID 1 searches ",1," and does not match the 11. A posted ",," trims to
				// empty, so then only the column counts.
				bool IsMandatoryField = (bool)DSObligatoryFields.Tables[0].Rows[row_count]["obligatory"] || (Utility.GetFormRequest("CatTopicID", string.Empty).Trim(",".ToCharArray()) != string.Empty && MandatoryFormFields.IndexOf("," + DSObligatoryFields.Tables[0].Rows[row_count]["formfield_id"].ToString() + ",") >= 0);

				if (IsMandatoryField)
				{
					// Two separate try blocks are used because text fields lack a range validator
					// and list fields lack a text box. A failed cast for one kind must not skip
					// the setup of the other kind.
					try
					{
						// Any "*" in the caption counts as already marked, unlike
						// SetAdditionalMandatoryFields, which looks for the span markup.
						if (((Literal)FindControl("lbl" + row)).Text.IndexOf("*") < 0)
						{
							((Literal)FindControl("lbl" + row)).Text += "<span class=\"validation\">*</span>";
						}
						RequiredFieldValidator rfv = FindControl("rfv" + row) as RequiredFieldValidator;
						if (rfv != null)
						{
							rfv.Text = "";
							rfv.Enabled = true;
							rfv.ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
							rfv.CssClass = "ErrorMsg";
						}
						// In combined mode the shared city box gets the narrower style. In
						// separated mode the combined-row validator is switched off, because the
						// city value is then read from txbCity1. The asterisk and tooltip go to
						// the "1" controls, and their style is applied only when FieldIsRequired
						// agrees.
						if (row == "City")
						{
                            if (!_isPostalCitySeparated)
                            {
                                ((TextBox)FindControl("txb" + row)).CssClass = "MiddleValidation";
                            }
                            else
                            {
                                rfvCity.Enabled = false;
                                if (((Literal)FindControl("lbl" + row + "1")).Text.IndexOf("*") < 0)
                                    ((Literal)FindControl("lbl" + row + "1")).Text += "<span class=\"validation\">*</span>";
                                if (FieldIsRequired("City"))
                                    ((TextBox)FindControl("txb" + row + "1")).CssClass = "validation";
                                ((TextBox)FindControl("txb" + row + "1")).ToolTip = DBLabelling.GetString(row).Replace("*", "") + Required;
                            }
						}
						else if (row == "PostalCode")
                        {
							// Same handling as City, with the "SmallValidation" style for the
							// combined box.
							if (!_isPostalCitySeparated)
							{
								((TextBox)FindControl("txb" + row)).CssClass = "SmallValidation";
							}
							else
							{
								rfvPostalCode.Enabled = false;
								if (((Literal)FindControl("lbl" + row + "1")).Text.IndexOf("*") < 0)
									((Literal)FindControl("lbl" + row + "1")).Text += "<span class=\"validation\">*</span>";
                                if (FieldIsRequired("PostalCode"))
                                    ((TextBox)FindControl("txb" + row + "1")).CssClass = "validation";
								((TextBox)FindControl("txb" + row + "1")).ToolTip = DBLabelling.GetString(row).Replace("*", "") + Required;
							}
                        }
						else
						{
							((TextBox)FindControl("txb" + row)).CssClass = "validation";
						}
						((TextBox)FindControl("txb" + row)).ToolTip = DBLabelling.GetString(row).Replace("*", "") + Required;
					}
					catch{}
					// Range validators and list styles are handled here. In radio salutation mode
					// the control under the "ddl" ID is a RadioButtonList, so the DropDownList
					// lookup yields null and only the radio tooltip is set.
					try
					{
						RangeValidator rav = FindControl("rva" + row) as RangeValidator;
						if (rav != null)
						{
							rav.Enabled = true;
							rav.ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
							rav.Text = "";
							rav.CssClass = "ErrorMsg";
						}
						DropDownList ddl = FindControl("ddl" + row) as DropDownList;
						if (ddl != null)
						{
							ddl.CssClass = "validation";
							ddl.ToolTip = DBLabelling.GetString(row) + Required;
						}
						RadioButtonList rbl = FindControl("ddl" + row) as RadioButtonList;
						if (rbl != null)
						{
							rbl.ToolTip = DBLabelling.GetString(row) + Required;
						}
					}
					catch{}
				}
				else
				{
					// Non-mandatory fields have both validators switched off and a tooltip made of
					// the caption only; a missing control throws and is swallowed.
					try
					{
						((RequiredFieldValidator)FindControl("rfv" + row)).Enabled = false;
						((TextBox)FindControl("txb" + row)).ToolTip = DBLabelling.GetString(row);
					}
					catch{}
					try
					{
						((RangeValidator)FindControl("rva" + row)).Enabled = false;
						((DropDownList)FindControl("ddl" + row)).ToolTip = DBLabelling.GetString(row);
					}
					catch{}
				}
			}
        }
		#endregion Pflichtfelder

        #region Hidden
        /// <summary>
        /// Handles only the LanguageID entry of the hidden-field table: the language list is forced
        /// to FormLang and its row hidden, so a save stores the form language.
        /// </summary>
        private void setHiddenFields(int formular)
		{
			DSHiddenFields = Formfield.HiddenFields(formular);
			for (int row_count = 0; row_count < DSHiddenFields.Tables[0].Rows.Count; row_count++)
			{
				string row = DSHiddenFields.Tables[0].Rows[row_count]["formfield"].ToString();
				if (row == "LanguageID")
				{
					// The selection is cleared first because a DropDownList rejects two selected
					// items. ddlLanguageID must contain an item with value FormLang, or
					// FindByValue returns null and the next line throws outside any try.
					ddlLanguageID.SelectedIndex = -1;
					ddlLanguageID.Items.FindByValue(FormLang.ToString()).Selected = true;
					FindControl("rowLanguageID").Visible = false;
				}
			}
        }
		#endregion Hidden

        #region Button
        /// <summary>
        /// Page.IsValid reflects the validation run before this handler, with the validators as
        /// Page_Load configured them. Nothing is saved when it is false, but the row marking below
        /// runs in every case.
        /// </summary>
        public void butSave_Click(Object sender, EventArgs e)
        {
			if (Page.IsValid)
			{
                // Prüfung Mailadresse doppelt
                if (!UtilityCheck.CheckContactEmail(Contact.ContactID, txbEmail.Text))
                {
                    // Switches the message to the duplicate-email text and styles it as an error;
                    // otherwise it keeps the save confirmation set in Page_Load.
                    MessageLabel.InnerHtml = CULabelling.Fields["AdviceDoubleEmailLabel"].Value;
                    MessageInfo.Attributes.Add("class", "validation");
                }
                else
                {
                    // Adressdaten eintragen
                    setContactContent();

                    // und speichern
                    Contact.Save(UseChangeRequestApproval);

                    // Counts a change for the newsletter delivery after the save; the check passes
                    // for any value other than an empty string, including null.
                    if (NLDeliveryID != string.Empty)
                    {
                        Utility.SaveDeliveryChangeCount(NLDeliveryID, "-10", Contact.ContactID);
                    }
                }
                // Shown after a valid postback in both branches: the confirmation on success, the
                // duplicate notice otherwise.
                MessageInfo.Visible = true;
			}
            // Reapplies the mandatory markers and revalidates, so the validity read below matches
            // the current validator set.
            setObligatoryFields(true);
            // An empty group name returns the validators of the default group, which includes the
            // dynamically added ones.
            ValidatorCollection validators = Page.GetValidators("");
            List<string> markedFair = new List<string>();
            foreach (BaseValidator val in validators)
            {
                try
                {
                    // Row IDs are built from the validated control's ID minus its three-letter
                    // prefix. Example: "txbSurName" gives "SurName" and row "rowSurName";
                    // "txbPostalCode1" gives "rowPostalCode1".
                    if (val.ControlToValidate.Length > 3)
                    {
                        string lin = val.ControlToValidate.Substring(3);
                        string erg = "row" + lin;
                        HtmlGenericControl temp = FindControl(erg) as HtmlGenericControl;
                        if (temp != null)
                        {
                            // A control stays marked once any enabled validator on it has failed,
                            // so a later passing validator on the same control does not clear the
                            // class. An example is the character check following a failing
                            // required check. A failure on SurName sets the class "ErrorLine
                            // SurName".
                            if (((val.Enabled && !val.IsValid)) || markedFair.Contains(val.ControlToValidate))
                            {
                                temp.Attributes.Add("class", "ErrorLine " + lin);
                                if (!markedFair.Contains(val.ControlToValidate))
                                {
                                    markedFair.Add(val.ControlToValidate);
                                }
                            }
                            else
                            {
                                // Rows with only passing or disabled validators get an empty
                                // class, which replaces an earlier error mark.
                                temp.Attributes.Add("class", "");
                            }
                        }
                    }
                }
                catch (Exception) { }
            }
        }

        /// <summary>
        /// Redirects to the same URL, so the next request is a fresh first load that refills the
        /// form from the stored contact and drops unsaved input.
        /// </summary>
        protected void butClear_Click(Object sender, EventArgs e)
        {
            Response.Redirect(Request.Url.AbsoluteUri);
        }
		#endregion Button

        #region Hilfe
		/// <summary>
		/// Copies every control back into Contact, whether or not its row is visible. Lists without
		/// a selected item give null; text boxes give their text, empty string included.
		/// </summary>
		private void setContactContent()
		{
            // Falls back to "1" when nothing is selected; see GetSalutationId.
            Contact.SalutationID = GetSalutationId();
			Contact.TitleID = this.ddlTitleID.SelectedItem == null? null:this.ddlTitleID.SelectedItem.Value;
			Contact.SurName = txbSurName.Text;			
			Contact.FirstName = txbFirstName.Text;			
			Contact.Company = txbCompany.Text;			
			Contact.PositionID = this.ddlPositionID.SelectedItem==null?null:this.ddlPositionID.SelectedItem.Value;
            Contact.JobID = this.ddlJobID.SelectedItem == null?null:this.ddlJobID.SelectedItem.Value;
            Contact.BranchID = this.ddlBranchID.SelectedItem == null?null:this.ddlBranchID.SelectedItem.Value;
            Contact.InvestorTypeID = this.ddlInvestorTypeID.SelectedItem == null?null:this.ddlInvestorTypeID.SelectedItem.Value;
            Contact.EmployeeID = this.ddlEmployeeID.SelectedItem == null?null:this.ddlEmployeeID.SelectedItem.Value;
            Contact.DepartementID = this.ddlDepartementID.SelectedItem == null?null:this.ddlDepartementID.SelectedItem.Value;
			Contact.DateOfBirth = txbDateOfBirth.Text;			
			Contact.CompanyFormation = txbCompanyFormation.Text;			
			Contact.SexID = this.ddlSexID.SelectedItem == null ? null : this.ddlSexID.SelectedItem.Value;
            Contact.MaritalStatusID = this.ddlMaritalStatusID.SelectedItem == null ? null : this.ddlMaritalStatusID.SelectedItem.Value;
            Contact.Middlename = txbadrMiddleName.Text;
            Contact.JobPosition = txbadrJob_position.Text;
            Contact.Job = txbadrJob.Text;
            Contact.Branch = txbadrBranch.Text;
            Contact.InvestorType = txtadrInvestorType.Text;
            Contact.Employee = txbadrEmployee.Text;
            Contact.Departement = txbadrDepartement.Text;
            Contact.Address1 = txbAddress1.Text;
            Contact.Address2 = txbAddress2.Text;
            Contact.PostBox = txbPostBox.Text;
            // Reads back the same box pair that setFormContent filled, chosen by
            // _isPostalCitySeparated.
            if (!_isPostalCitySeparated)
            {               
                Contact.PostalCode = txbPostalCode.Text;
                Contact.City = txbCity.Text;
            }
            else
            {
                Contact.PostalCode = txbPostalCode1.Text;
                Contact.City = txbCity1.Text;
            }
            Contact.Region = txbRegion.Text;
            Contact.District = txbadrDistrict.Text;
            Contact.RegionID = this.ddladrRegionID.SelectedItem == null ? null : this.ddladrRegionID.SelectedItem.Value;
            Contact.CountryCode = this.ddlCountryCode.SelectedItem == null ? null : this.ddlCountryCode.SelectedItem.Value;
            Contact.DistrictID = this.ddladrDistrictID.SelectedItem == null ? null : this.ddladrDistrictID.SelectedItem.Value;
            Contact.Phone = txbPhone.Text;
            Contact.PhoneCompany = txbPhoneCompany.Text;
            Contact.Mobile = txbMobile.Text;
            Contact.Fax = txbFax.Text;
            Contact.Email = txbEmail.Text;
            Contact.Web = txbWeb.Text;
            Contact.Phone3 = txbadrPhone3.Text;
            Contact.Phone4 = txbadrPhone4.Text;
            Contact.Phone5 = txbadrPhone5.Text;
            Contact.Email2 = txbadrEmail2.Text;
            Contact.Web2 = txbadrWeb2.Text;
			// setFormContent never fills the password box, so an empty box means the stored
			// password stays unchanged.
			if(txbPassword.Text != "")
			{
				Contact.Password = txbPassword.Text;
			}
            Contact.LanguageID = this.ddlLanguageID.SelectedItem==null?null:this.ddlLanguageID.SelectedItem.Value;
            Contact.MailFormatID = this.ddlMailFormatID.SelectedItem == null ? null : this.ddlMailFormatID.SelectedItem.Value;
			Contact.Comment = txbComment.Text;
			// sicherstellen, dass der Contact als gueltig markiert ist
			Contact.Code = Contact.Code;
            Contact.Supplement1 = txbadrSupplement1.Text;
            Contact.Supplement2 = txbadrSupplement2.Text;
            Contact.Supplement3 = txbadrSupplement3.Text;
            Contact.Supplement4 = txbadrSupplement4.Text;
            Contact.Supplement5 = txbadrSupplement5.Text;
            Contact.Supplement1ID = this.ddladrSupplementID1.SelectedItem == null ? null : this.ddladrSupplementID1.SelectedItem.Value;
            Contact.Supplement2ID = this.ddladrSupplementID2.SelectedItem == null ? null : this.ddladrSupplementID2.SelectedItem.Value;
            Contact.Supplement3ID = this.ddladrSupplementID3.SelectedItem == null ? null : this.ddladrSupplementID3.SelectedItem.Value;
            Contact.Supplement4ID = this.ddladrSupplementID4.SelectedItem == null ? null : this.ddladrSupplementID4.SelectedItem.Value;
            // A null stored value, shown as unchecked, is written back as false.
            Contact.TrackingConfirmation = ckbTrackingConfirmation.Checked;
		}

		/// <summary>
		/// Fills every control from the loaded Contact on the first request; the lists must already
		/// be bound by InitLists.
		/// </summary>
		private void setFormContent(string ContactID)
		{
            // Selects the stored salutation in the drop-down without clearing first. In radio mode
            // the radio list is cleared and then selected, leaving nothing chosen if the value is
            // absent.
            if (ddlSalutationID.Items.FindByValue(Contact.SalutationID) != null) ddlSalutationID.Items.FindByValue(Contact.SalutationID).Selected = true;
            if (UseRadioForSalutation)
            {
                RadioButtonList rblSalutationID = rowSalutationID.FindControl("ddlSalutationID") as RadioButtonList;
                if (rblSalutationID != null)
                {
                    rblSalutationID.SelectedIndex = -1;
                    ListItem rblItem = rblSalutationID.Items.FindByValue(Contact.SalutationID);
                    if (rblItem != null) rblItem.Selected = true;
                }
            }
            DropdownSelectByValue(this.ddlTitleID, Contact.TitleID);
            txbSurName.Text = Contact.SurName;
            txbFirstName.Text = Contact.FirstName;
            txbCompany.Text = Contact.Company;
            DropdownSelectByValue(this.ddlPositionID, Contact.PositionID);
            DropdownSelectByValue(this.ddlJobID, Contact.JobID);
            DropdownSelectByValue(this.ddlBranchID, Contact.BranchID);
            DropdownSelectByValue(this.ddlInvestorTypeID, Contact.InvestorTypeID);
            DropdownSelectByValue(this.ddlEmployeeID, Contact.EmployeeID);
            DropdownSelectByValue(this.ddlDepartementID, Contact.DepartementID);
            txbDateOfBirth.Text = Contact.DateOfBirth;
            txbCompanyFormation.Text = Contact.CompanyFormation;
            DropdownSelectByValue(this.ddlSexID, Contact.SexID);
            DropdownSelectByValue(this.ddlMaritalStatusID, Contact.MaritalStatusID);
            txbadrMiddleName.Text = Contact.Middlename;
            txbadrJob_position.Text = Contact.JobPosition;
            txbadrJob.Text = Contact.Job;
            txbadrBranch.Text = Contact.Branch;
            txtadrInvestorType.Text = Contact.InvestorType;
            txbadrEmployee.Text = Contact.Employee;
            txbadrDepartement.Text = Contact.Departement;
            txbAddress1.Text = Contact.Address1;
            txbAddress2.Text = Contact.Address2;
            txbPostBox.Text = Contact.PostBox;
            DropdownSelectByValue(this.ddlCountryCode, Contact.CountryCode);
            // Only the box pair in use is filled; the other pair stays empty.
            if (!_isPostalCitySeparated)
            {
                txbPostalCode.Text = Contact.PostalCode;
                txbCity.Text = Contact.City;
            }
            else
            {
                txbPostalCode1.Text = Contact.PostalCode;
                txbCity1.Text = Contact.City;
            }
            txbRegion.Text = Contact.Region;
            DropdownSelectByValue(this.ddladrRegionID, Contact.RegionID);
            txbadrDistrict.Text = Contact.District;
            DropdownSelectByValue(this.ddladrDistrictID, Contact.DistrictID);
            txbPhone.Text = Contact.Phone;
            txbPhoneCompany.Text = Contact.PhoneCompany;
            txbMobile.Text = Contact.Mobile;
            txbFax.Text = Contact.Fax;
            txbEmail.Text = Contact.Email;
            txbWeb.Text = Contact.Web;
            txbadrPhone3.Text = Contact.Phone3;
            txbadrPhone4.Text = Contact.Phone4;
            txbadrPhone5.Text = Contact.Phone5;
            txbadrEmail2.Text = Contact.Email2;
            txbadrWeb2.Text = Contact.Web2;
			DropdownSelectByValue(this.ddlLanguageID, Contact.LanguageID);
			DropdownSelectByValue(this.ddlMailFormatID, Contact.MailFormatID);
			txbComment.Text = Contact.Comment;
            txbadrSupplement1.Text = Contact.Supplement1;
            txbadrSupplement2.Text = Contact.Supplement2;
            txbadrSupplement3.Text = Contact.Supplement3;
            txbadrSupplement4.Text = Contact.Supplement4;
            txbadrSupplement5.Text = Contact.Supplement5;
            DropdownSelectByValue(this.ddladrSupplementID1, Contact.Supplement1ID);
            DropdownSelectByValue(this.ddladrSupplementID2, Contact.Supplement2ID);
            DropdownSelectByValue(this.ddladrSupplementID3, Contact.Supplement3ID);
            DropdownSelectByValue(this.ddladrSupplementID4, Contact.Supplement4ID);
            // A null TrackingConfirmation shows as unchecked.
            ckbTrackingConfirmation.Checked = Contact.TrackingConfirmation.HasValue? Contact.TrackingConfirmation.Value:false;
		}

        /// <summary>
        /// Binds every lookup list in the form language and is only called on the first request.
        /// Each list gets its own data source object, and the radio salutation list gets its own
        /// Salutations instance.
        /// </summary>
        private void InitLists()
        {
            int languageCode = FormLang;
            CULanguages.Load(0);
            this.ddlLanguageID.DataSource = CULanguages;
            this.ddlLanguageID.DataBind();
            this.ddlCountryCode.DataSource = new Renmenex.Contact.Countries(languageCode, false);
            this.ddlCountryCode.DataBind();
            this.ddlTitleID.DataSource = new Renmenex.Contact.Titles(languageCode, false);
            this.ddlTitleID.DataBind();
            this.ddlSalutationID.DataSource = new Renmenex.Contact.Salutations(false, languageCode);
            this.ddlSalutationID.DataBind();
            // The drop-down is bound even in radio mode, because the ddlSalutationID field still
            // points at it and GetSalutationId falls back to it.
            if (UseRadioForSalutation)
            {
                RadioButtonList rblSalutationID = rowSalutationID.FindControl("ddlSalutationID") as RadioButtonList;
                if (rblSalutationID != null)
                {
                    rblSalutationID.DataSource = new Renmenex.Contact.Salutations(false, languageCode);
                    rblSalutationID.DataBind();
                }
            }
            this.ddlPositionID.DataSource = new Renmenex.Contact.Positions(languageCode, false);
            this.ddlPositionID.DataBind();
            this.ddlJobID.DataSource = new Renmenex.Contact.Jobs(languageCode, false);
            this.ddlJobID.DataBind();
            this.ddlBranchID.DataSource = new Renmenex.Contact.Branches(languageCode, false);
            this.ddlBranchID.DataBind();
            this.ddlInvestorTypeID.DataSource = new Renmenex.Contact.InvestorTypes(languageCode, false);
            this.ddlInvestorTypeID.DataBind();
            this.ddlEmployeeID.DataSource = new Renmenex.Contact.EmployeeNumbers();
            this.ddlEmployeeID.DataBind();
            this.ddlDepartementID.DataSource = new Renmenex.Contact.Departments(languageCode, false);
            this.ddlDepartementID.DataBind();
            this.ddlSexID.DataSource = new Renmenex.Contact.Sexes(languageCode, false);
            this.ddlSexID.DataBind();
            this.ddlMaritalStatusID.DataSource = new Renmenex.Contact.MaritalStates(languageCode, false);
            this.ddlMaritalStatusID.DataBind();
            this.ddlMailFormatID.DataSource = new Renmenex.Contact.MailFormats(false);
            this.ddlMailFormatID.DataBind();
            this.ddladrRegionID.DataSource = new Renmenex.Contact.Regions(languageCode, false);
            this.ddladrRegionID.DataBind();
            this.ddladrDistrictID.DataSource = new Renmenex.Contact.Districts(languageCode, false);
            this.ddladrDistrictID.DataBind();
            // The last argument pairs each supplement list with its own set, 1 to 4.
            this.ddladrSupplementID1.DataSource = new Renmenex.Contact.Supplements(languageCode, false, 1);
            this.ddladrSupplementID1.DataBind();
            this.ddladrSupplementID2.DataSource = new Renmenex.Contact.Supplements(languageCode, false, 2);
            this.ddladrSupplementID2.DataBind();
            this.ddladrSupplementID3.DataSource = new Renmenex.Contact.Supplements(languageCode, false, 3);
            this.ddladrSupplementID3.DataBind();
            this.ddladrSupplementID4.DataSource = new Renmenex.Contact.Supplements(languageCode, false, 4);
            this.ddladrSupplementID4.DataBind();
        }
		#endregion Hilfe
		#endregion Events

		#region Functions
        /// <summary>
        /// Returns the contact's checked topics whose category ID is 1, as a comma list, or "0"
        /// when there are none. Example: rows 4 and 8 build ",4,8"; the leading comma is removed
        /// and "4,8" is returned.
        /// </summary>
        private string CurrentTopicIdList()
        {
            string catID = string.Empty;
            SqlParameter[] prm = new SqlParameter[1];
            prm[0] = new SqlParameter("@fk_contact_id", ContactID);
            string sql = @"	SELECT [categories_topics_id]
	                        FROM [NL_CONTACT_CATEGORIES_TOPICS]
		                        INNER JOIN [NL_CATEGORIES_TOPICS] ON [NL_CONTACT_CATEGORIES_TOPICS].[fk_categories_topics_id] = [NL_CATEGORIES_TOPICS].[categories_topics_id]
	                        WHERE fk_contact_id=@fk_contact_id AND [NL_CONTACT_CATEGORIES_TOPICS].checked=1
		                        AND [NL_CATEGORIES_TOPICS].fk_categories_id = 1";
            DataTable dt = new DataTable();
            // Runs against the Contact DSN with ContactID passed as a parameter; a result without
            // tables leaves dt empty and yields "0".
            DataSet ds = SqlHelper.ExecuteDataset(Renmenex.Contact.DBTools.DSN, CommandType.Text, sql, prm);
            if (ds.Tables.Count > 0) dt = ds.Tables[0];

            foreach (DataRow row in dt.Rows)
                catID = catID + "," + row["categories_topics_id"].ToString();
            if (catID.StartsWith(",")) catID = catID.Remove(0, 1);
            if (catID == string.Empty) catID = "0";
            return catID;
        }
        private string TopicIdParameters(string topicIds, List<SqlParameter> prms)
        {
            List<string> names = new List<string>();
            foreach (string topicId in topicIds.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                int id;
                if (int.TryParse(topicId.Trim(), out id))
                {
                    // The suffix is the number of names so far, which keeps the names unique
                    // within one call.
                    string name = "@fk_categories_topics_id" + names.Count;
                    names.Add(name);
                    prms.Add(new SqlParameter(name, id));
                }
            }
            return names.Count > 0 ? string.Join(",", names.ToArray()) : "0";
        }
        /// <summary>
        /// Clears the selection first, because a DropDownList throws when more than one item is
        /// selected. A value without a matching item leaves nothing explicitly selected, which the
        /// list renders as its first item.
        /// </summary>
        private void DropdownSelectByValue(DropDownList ddl, string selectedValue)
        {
            ddl.SelectedIndex = -1;
            ListItem ListItem = ddl.Items.FindByValue(selectedValue);
            if (ListItem != null)
                ListItem.Selected = true;
        }
        /// <summary>
        /// True when the "isPostalLocationSeparate" field of the form's "nl_address_B_" container
        /// is non-empty; any failure reading it counts as false. It is not cached, so each call
        /// loads the container again.
        /// </summary>
        private bool getIsSeparatePostalCity()
        {
            Renmenex.ContentUpdate.Container CUCont = new Renmenex.ContentUpdate.Container();
            CUCont.LanguageCode = FormLang;
            CUCont.LoadByName("nl_address_B_" + FormularID);
            try
            {
                if (CUCont.Fields["isPostalLocationSeparate"].Value != "")
                {
                    return true;
                }
            }
            catch
            {
            }
            return false;
        }
        /// <summary>
        /// Same rule as getIsSeparatePostalCity for "UseChangeRequestApproval"; read at load and
        /// again at save, each time from the container.
        /// </summary>
        private bool UseChangeRequestApproval
        {
            get
            {
                Renmenex.ContentUpdate.Container CUCont = new Renmenex.ContentUpdate.Container();
                CUCont.LanguageCode = FormLang;
                CUCont.LoadByName("nl_address_B_" + FormularID);
                try
                {
                    if (CUCont.Fields["UseChangeRequestApproval"].Value != "")
                    {
                        return true;
                    }
                }
                catch
                {
                }
                return false;
            }
        }

        #region Validator For Each Field
        /// <summary>
        /// Cached for the request in validationForEachField. Only the exact strings "true" or "1"
        /// switch it on, so "True" does not, and a failing field lookup is not caught here.
        /// </summary>
        private bool IsValidationForEachField
        {
            get
            {
                if (!validationForEachField.HasValue)
                {
                    Renmenex.ContentUpdate.Container CUCont = new Renmenex.ContentUpdate.Container() { LanguageCode = FormLang };
                    CUCont.LoadByName("nl_address_B_" + FormularID);
                    if (CUCont.Fields["IsValidationForEachField"].Value == "true" || CUCont.Fields["IsValidationForEachField"].Value == "1") validationForEachField = true;
                    else validationForEachField = false;
                }
                return validationForEachField.Value;
            }
        }
        /// <summary>
        /// Same caching and "true"/"1" rule. When on, setVisible writes each visible text field's
        /// caption into its placeholder attribute.
        /// </summary>
        private bool UsePlaceHolderForTextField
        {
            get
            {
                if (!placeHolderForTextField.HasValue)
                {
                    Renmenex.ContentUpdate.Container CUCont = new Renmenex.ContentUpdate.Container() { LanguageCode = FormLang };
                    CUCont.LoadByName("nl_address_B_" + FormularID);
                    if (CUCont.Fields["UsePlaceHolderForTextField"].Value == "true" || CUCont.Fields["UsePlaceHolderForTextField"].Value == "1") placeHolderForTextField = true;
                    else placeHolderForTextField = false;
                }
                return placeHolderForTextField.Value;
            }
        }
        /// <summary>
        /// Caches the "FieldIsRequiredLabel" text only once it is non-empty, so an empty label
        /// reloads the container on each access.
        /// </summary>
        private string DefaultRequiredFieldMessage
        {
            get
            {
                if (string.IsNullOrEmpty(defaultRequiredFieldMessage))
                {
                    Renmenex.ContentUpdate.Container CUCont = new Renmenex.ContentUpdate.Container() { LanguageCode = FormLang };
                    CUCont.LoadByName("nl_address_B_" + FormularID);
                    defaultRequiredFieldMessage = CUCont.Fields["FieldIsRequiredLabel"].Value;
                }
                return defaultRequiredFieldMessage;
            }
        }
        /// <summary>
        /// When per-field validation is on, replaces the summary with one server-side required
        /// validator inside each obligatory field's row. These validators are rebuilt on every
        /// request, which lets them validate postbacks. Only the "obligatory" column counts here;
        /// category-driven mandatory fields get theirs through AddFlexibleValidator.
        /// </summary>
        private void SetupValidationForEachField(int formId)
        {
            if (!IsValidationForEachField) return;
            // The summary is switched off because each row now shows its own message.
            ValidationSummary1.Enabled = false;

            DataSet oblFields = Formfield.ObligatoryFields(formId);
            if (oblFields.Tables.Count > 0 && oblFields.Tables[0].Rows.Count > 0)
            {
                // Keeps only the rows flagged obligatory.
                oblFields.Tables[0].DefaultView.RowFilter = "obligatory=1";
                foreach (DataRowView row in oblFields.Tables[0].DefaultView)
                {
                    string rowName = row["formfield"].ToString();
                    string rawRowName = rowName;
                    // Separated mode maps PostalCode and City to their "1" rows and boxes, while
                    // the raw name still selects the message.
                    if (_isPostalCitySeparated)
                    {
                        if (("row" + rowName).Equals("rowPostalCode", StringComparison.CurrentCultureIgnoreCase) || ("row" + rowName).Equals("rowCity", StringComparison.CurrentCultureIgnoreCase))
                        {
                            rowName = rowName + "1";
                        }
                    }
                    Control currentRow = FindControl("row" + rowName);
                    // In combined mode postal code and city share one row, so each validator goes
                    // into its own div instead of a row. Example: "City" with separation off uses
                    // divCity and txbCity.
                    if ((rowName.Equals("City", StringComparison.CurrentCultureIgnoreCase) || rowName.Equals("PostalCode", StringComparison.CurrentCultureIgnoreCase)) && !_isPostalCitySeparated)
                    {
                        if (rowName.Equals("City", StringComparison.CurrentCultureIgnoreCase))
                        {
                            currentRow = FindControl("divCity");
                        }
                        else
                        {
                            currentRow = FindControl("divPostalCode");
                        }
                    }
                    TextBox currentTxb = FindControl("txb" + rowName) as TextBox;
                    if (currentRow != null && currentTxb != null)
                    {
                        // The markup validator is disabled and hidden so the field is not reported
                        // twice.
                        RequiredFieldValidator rfvCurrentField = FindControl("rfv" + rowName) as RequiredFieldValidator;
                        if (rfvCurrentField != null)
                        {
                            rfvCurrentField.Enabled = false;
                            rfvCurrentField.Visible = false;
                        }
                        RequiredFieldValidator newRfvCurrent = new RequiredFieldValidator() { EnableClientScript = false, ErrorMessage = ValLabelling.GetString(rawRowName, DefaultRequiredFieldMessage), CssClass = "ErrorMsg", ControlToValidate = currentTxb.ID, Display = ValidatorDisplay.Dynamic, ForeColor = Color.Empty };
                        // Index 0 puts the message before the field's other controls in its host.
                        currentRow.Controls.AddAt(0, newRfvCurrent);
                        // Email also gets a format check at index 1, right after its required
                        // validator, replacing the markup revEmail; it shows the same
                        // required-field text.
                        if (rowName.ToLower() == "email")
                        {
                            RegularExpressionValidator revCurrent = FindControl("rev" + rowName) as RegularExpressionValidator;
                            if (revCurrent != null)
                            {
                                revCurrent.Enabled = false;
                                revCurrent.Visible = false;
                            }
                            RegularExpressionValidator newRevCurrent = new RegularExpressionValidator() { EnableClientScript = false, ControlToValidate = currentTxb.ID, CssClass = "ErrorMsg", ErrorMessage = ValLabelling.GetString(rawRowName, DefaultRequiredFieldMessage), ValidationExpression = @"^([a-zA-Z0-9_\-\&amp;\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,})(\]?)$", Display = ValidatorDisplay.Dynamic, ForeColor = Color.Empty };
                            currentRow.Controls.AddAt(1, newRevCurrent);
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Adds a server-side required validator for one field made mandatory by
        /// SetAdditionalMandatoryFields, only in per-field validation mode. In combined postal code
        /// and city mode both validators go into rowPostalCode. Otherwise the host is "row" plus
        /// the name and the box is "txb" plus the name, and nothing is added when either is
        /// missing.
        /// </summary>
        private void AddFlexibleValidator(string rowName)
        {
            if (!IsValidationForEachField) return;
            // PostalCode & City for single field
            if ((rowName.ToLower() == "city" || rowName.ToLower() == "postalcode") && !getIsSeparatePostalCity())
            {
                Control currentRow = FindControl("rowPostalCode");
                TextBox currentTxb = FindControl(rowName.ToLower() == "city" ? "txbCity" : "txbPostalCode") as TextBox;
                if (currentRow != null && currentTxb != null)
                {
                    RequiredFieldValidator newRfvCurrent = new RequiredFieldValidator() { EnableClientScript = false, ErrorMessage = ValLabelling.GetString(rowName, DefaultRequiredFieldMessage), CssClass = "ErrorMsg", ControlToValidate = currentTxb.ID, ForeColor = Color.Empty };
                    currentRow.Controls.AddAt(0, newRfvCurrent);
                }
            }
            else
            {
                Control currentRow = FindControl("row" + rowName);
                TextBox currentTxb = FindControl("txb" + rowName) as TextBox;
                if (currentRow != null && currentTxb != null)
                {
                    RequiredFieldValidator newRfvCurrent = new RequiredFieldValidator() { EnableClientScript = false, ErrorMessage = ValLabelling.GetString(rowName, DefaultRequiredFieldMessage), CssClass = "ErrorMsg", ControlToValidate = currentTxb.ID, ForeColor = Color.Empty };
                    currentRow.Controls.AddAt(0, newRfvCurrent);
                }
            }

        }
        #endregion Validator For Each Field
        #region Radio Buttons für Anrede
        /// <summary>
        /// Cached for the request and first read in Page_Init, so it uses the form ID taken from
        /// the query string.
        /// </summary>
        private bool UseRadioForSalutation
        {
            get
            {
                if (!radioForSalutation.HasValue)
                {
                    Renmenex.ContentUpdate.Container CUCont = new Renmenex.ContentUpdate.Container() { LanguageCode = FormLang };
                    CUCont.LoadByName("nl_address_B_" + FormularID);
                    if (CUCont.Fields["UseRadioForSalutation"].Value == "true" || CUCont.Fields["UseRadioForSalutation"].Value == "1") radioForSalutation = true;
                    else radioForSalutation = false;
                }
                return radioForSalutation.Value;
            }
        }
        /// <summary>
        /// Reads the radio list when it exists, else the drop-down; with nothing selected, either
        /// way returns "1".
        /// </summary>
        private string GetSalutationId()
        {
            if (UseRadioForSalutation)
            {
                // Radio Buttons
                RadioButtonList ddlSalutationID = rowSalutationID.FindControl("ddlSalutationID") as RadioButtonList;
                if (ddlSalutationID != null)
                {
                    return (0 > ddlSalutationID.SelectedIndex) ? "1" : ddlSalutationID.SelectedItem.Value;
                }
            }
            return (0 > this.ddlSalutationID.SelectedIndex) ? "1" : this.ddlSalutationID.SelectedItem.Value;
        }
        #endregion

        #region Flexible Mandatory Form Field
        /// <summary>
        /// Set by InitMandatoryValues from the "FlexibleMandatoryFormField" setting; while false,
        /// FieldIsRequired reports every field as required.
        /// </summary>
        private bool FlexibleField = false;
        /// <summary>
        /// Topic IDs that trigger the big validation; null until InitMandatoryValues runs.
        /// </summary>
        private string[] CatSaveMandatoryFormField;
        /// <summary>
        /// Comma-wrapped list of mandatory field IDs such as ",4,11,", so that a search for ",ID,"
        /// matches whole IDs only. It stays empty unless flexible fields are on.
        /// </summary>
        private string MandatoryFormFields = string.Empty;
        /// <summary>
        /// Nullable caches for the container flags; null means the flag has not been read yet in
        /// this request.
        /// </summary>
        private bool? validationForEachField = null;
        private bool? placeHolderForTextField = null;
        private bool? radioForSalutation = null;
        private string defaultRequiredFieldMessage = string.Empty;
        /// <summary>
        /// Needs DSVisibleFields from setVisible and MandatoryFormFields from InitMandatoryValues,
        /// and a field missing from the visible-field table is not required. Example: "SurName"
        /// with formfield_id 4 and MandatoryFormFields ",4,11," returns true.
        /// </summary>
        private bool FieldIsRequired(string fieldname)
        {
            if (!FlexibleField) return true;
            else
            {
                // The name is placed inside quotes in the filter, so callers pass fixed names
                // without quotes.
                DataRow[] rows = DSVisibleFields.Tables[0].Select(string.Format("formfield = '{0}'", fieldname));
                if (rows.Length > 0)
                {
                    string fieldID = rows[0]["formfield_id"].ToString();
                    return (MandatoryFormFields.IndexOf("," + fieldID + ",") >= 0);
                }
                else return false;
            }
        }
        /// <summary>
        /// With flexible fields on, loads the mandatory-field rows of this form for the selected
        /// topics: the posted CatTopicID list, or the contact's stored topics when none is posted.
        /// With flexible fields off, the trigger topics come from the "CatSaveMandatoryFormField"
        /// setting and MandatoryFormFields stays empty.
        /// </summary>
        private void InitMandatoryValues()
        {
            string catID = Utility.GetFormRequest("CatTopicID", string.Empty);
            string flex = Renmenex.ContentUpdate.Utility.GetSettingValue("FlexibleMandatoryFormField");
            // Accepts "1", or "true" in any case.
            FlexibleField = (flex.Equals("1") || flex.Equals("true", StringComparison.OrdinalIgnoreCase));
            if (FlexibleField)
            {
                // One leading and one trailing comma are removed. Example: ",3,9," becomes "3,9".
                if (catID.StartsWith(",")) catID = catID.Remove(0, 1);
                if (catID.EndsWith(",")) catID = catID.Remove(catID.LastIndexOf(","), 1);

                string sql = string.Empty;
                List<SqlParameter> prms = new List<SqlParameter>();
                prms.Add(new SqlParameter("@fk_form_id", FormularID));
                sql = @"SELECT [categories_mandatory_formfield_id]
                              ,[fk_categories_topics_id]
                              ,[fk_form_id]
                              ,[formfield_ids]
                      FROM [NL_CATEGORIES_MANDATORY_FORMFIELD]
                      WHERE fk_form_id=@fk_form_id";
                if (catID != string.Empty)
                {
                    // Topic IDs are passed as parameters rather than as text; a list with no valid
                    // integer yields IN (0).
                    sql += " AND fk_categories_topics_id IN (" + TopicIdParameters(catID, prms) + ") ";
                }
                else
                {
                    sql += " AND fk_categories_topics_id IN (" + TopicIdParameters(CurrentTopicIdList(), prms) + ") ";
                }
                DataTable dt = new DataTable();
                DataSet ds = SqlHelper.ExecuteDataset(Renmenex.Contact.DBTools.DSN, CommandType.Text, sql, prms.ToArray());
                if (ds.Tables.Count > 0) dt = ds.Tables[0];

                // Every topic that has a mandatory-field row for this form becomes a trigger that
                // IsBigValidation checks.
                CatSaveMandatoryFormField = Array.ConvertAll<DataRow, string>(dt.Select(), row => row["fk_categories_topics_id"].ToString());
                MandatoryFormFields = ",";
                // Example: rows with formfield_ids "4, 11" and "7" give ",4,11,7,".
                foreach (DataRow row in dt.Rows)
                    MandatoryFormFields = MandatoryFormFields + row["formfield_ids"].ToString().Replace(" ", "") + ",";
            }
            else
                CatSaveMandatoryFormField = Renmenex.ContentUpdate.Utility.GetSettingValue("CatSaveMandatoryFormField").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
        }
        #endregion Flexible Mandatory Form Field
        #endregion Functions


    }
}
