/*
 * Drives a contact editing form for persons (contact type "1") and companies (type "2"). It loads
 * one contact into the fields, saves edits and new entries, runs searches that list matches of
 * both types, soft-deletes by status, and links contacts as employers, employees, parent companies
 * and subcompanies. Page_Load reads the contactid, parentID and childID query values and applies
 * permissions through InitSecurity; on the first request it also fills the dropdowns, loads the
 * contact, binds the relation grids and calls changetype, which takes field visibility, required
 * flags and ordering from the form field configuration. The hidden txbContactType box carries the
 * current type across postbacks, and the handlers compare against it, switch it and reread it.
 * Saves go through fillContact, which copies the form into the shared Contact object, and searches
 * fill the same object before running one search for each type.
 */
namespace Renmenex.Contact.UI.Address.controls
{
    using System;
    using System.Data;
    using System.Data.SqlClient;
    using System.Drawing;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    using System.Globalization;
    using System.Text.RegularExpressions;
    using Microsoft.ApplicationBlocks.Data;
    using System.Linq;
    using Renmenex.ContentUpdate;
    using Renmenex.Contact;
    using Renmenex.Labelling;
    using Renmenex.Utility;
    using DB = Renmenex.Contact.DB;

    public partial class AddressControl : System.Web.UI.UserControl
    {
        private Renmenex.Contact.Address AddressClass = new Renmenex.Contact.Address();
        /// <summary>
        /// Loaded in Page_Load only when the NewsletterTestPersonSetting value is "1" or "2".
        /// fillContact reads its NewsletterTestPersonSetting flag under the same condition, so the
        /// object is populated whenever that read happens after Page_Load in the same request.
        /// </summary>
        private Renmenex.ContentUpdate.User LoginUser = new Renmenex.ContentUpdate.User();
        /// <summary>
        /// Column chosen by SearchByField during the current request; PeopleGrid_PreRender checks
        /// it for "username". It is not kept in view state, so it stays empty on any request that
        /// runs no field search.
        /// </summary>
        private string searchField = "";

        /// <summary>
        /// Recreated empty in every Page_Load, then filled either from the database by LoadContact
        /// or Load, or from the form by fillContact. Most handlers read and write this one
        /// instance, so the order of Load and fillContact decides which values win.
        /// </summary>
        protected Renmenex.Contact.Contact Contact;
        protected Renmenex.Contact.Formfield Formfield;
        protected Renmenex.Contact.Labelling LocRM;

        protected System.Web.UI.WebControls.HyperLink bag_interests;
        protected System.Web.UI.HtmlControls.HtmlForm company;

        /// <summary>
        /// DSSearch holds the hits for the type in txbContactType and DSSearch2 the hits for the
        /// other type. savefields also reuses DSSearch for the duplicate-email check and for
        /// finding the saved contact's ID.
        /// </summary>
        protected System.Data.DataSet DSSearch;
        protected System.Data.DataSet DSSearch2;
        /// <summary>
        /// Set by changetype from the form field configuration. BindFieldPosition reads it and does
        /// nothing while it is null, which is the case on postbacks where changetype skipped its
        /// work.
        /// </summary>
        protected System.Data.DataSet DSVisibleFields;
        protected System.Data.DataSet DSObligatoryFields;
        protected System.Data.DataSet DSSearchControl;

        protected System.Web.UI.WebControls.ImageButton ImageButton1;

        protected System.Web.UI.HtmlControls.HtmlGenericControl tblPerson;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tblEmployee;

        /// <summary>
        /// UI language of the logged-in user, or 0 when reading the identity fails. Every label
        /// source and dropdown list in this control is first built for this language.
        /// </summary>
        protected int MaskLanguage = 0;
        /// <summary>
        /// parentID and childID come from the query string and are "" when absent or empty.
        /// savefields links a newly saved contact to whichever of them is set.
        /// </summary>
        protected string parentID = "";
        protected string childID = "";
        /// <summary>
        /// relationID is set by savefields to the contact_id of the saved contact and is used by
        /// the new-employee, new-employer and new-subcompany handlers to build their redirect.
        /// relationFlag is set by two of those handlers before saving; any non-empty value keeps
        /// savefields from redirecting on its own.
        /// </summary>
        protected string relationID = "";
        protected string relationFlag = "";
        /// <summary>
        /// True when savefields finds no email clash; otherwise the save is skipped and the
        /// contacts holding the email are listed.
        /// </summary>
        protected bool saveFlag = false;
        protected string editLink = "";
        protected string mailto = "";
        protected string webto = "";
        protected string bagContact = "";
        /// <summary>
        /// Contact ID from the query string, "" when absent or empty; switchImageButtons shows the
        /// copy-address link only when it is non-empty.
        /// </summary>
        protected string ContactID = "";
        protected string CopyToClipBoard = "";

        protected HtmlGenericControl addrowComment;
        protected HtmlGenericControl rowadrSupplementID5;

        //new address key
        protected HtmlSelect plzselect;
        /// <summary>
        /// Client IDs of the postal code and city boxes, assigned in every Page_Load and exposed
        /// publicly for client script that works with those two fields.
        /// </summary>
        public string PlzFieldID;
        public string CityFieldID;

        //ContentUpdate
        protected Renmenex.Labelling.Labelling CULabelling;

        /// <summary>
        /// Contact type for the form on the first request: the ct query value, "1" when ct is
        /// present but empty, or the AddressType setting when ct is absent. It is not set on
        /// postbacks.
        /// </summary>
        protected string FormType;
        protected System.Web.UI.WebControls.Literal SurNameScriptLiteral;
        protected System.Web.UI.WebControls.Literal FirstNameScriptLiteral;
        protected System.Web.UI.WebControls.Literal CompanyScriptLiteral;
        protected System.Web.UI.WebControls.Literal Address1ScriptLiteral;
        protected System.Web.UI.WebControls.Literal Address2ScriptLiteral;
        protected System.Web.UI.WebControls.Literal PLZScriptLiteral;
        protected System.Web.UI.WebControls.Literal CityScriptLiteral;
        protected System.Web.UI.WebControls.Literal SalutationScriptLiteral;
        protected System.Web.UI.WebControls.ImageButton SearchButton;
        protected System.Web.UI.HtmlControls.HtmlButton ConfirmContactButton;
        protected System.Web.UI.HtmlControls.HtmlButton RejectContactButton;
        protected System.Web.UI.WebControls.ImageButton imbPersonTypeA;
        protected System.Web.UI.WebControls.ImageButton imbPersonTypeB;
        protected System.Web.UI.WebControls.ImageButton imbCompanyTypeB;
        protected System.Web.UI.WebControls.ImageButton imbCompanyTypeA;
        protected System.Web.UI.WebControls.TextBox txbContactType;
        protected System.Web.UI.WebControls.Label lblMsgInfo;
        protected System.Web.UI.WebControls.Label lblMsgText;
        protected System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
        protected System.Web.UI.WebControls.Panel pnlPerson;
        protected HtmlGenericControl PersonTitleLabel;
        protected HyperLink CopyAddressButton;
        protected System.Web.UI.WebControls.Image CopyAddressImage;
        protected HyperLink MailButton;
        protected System.Web.UI.WebControls.Image MailImage;
        protected HyperLink WebButton;
        protected System.Web.UI.WebControls.Image WebImage;
        protected System.Web.UI.WebControls.Literal ltrPersonalFields;
        protected System.Web.UI.WebControls.Panel pnlAddress;
        protected HtmlGenericControl AddressTitleLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tblAddress;
        protected System.Web.UI.WebControls.Literal ltrAddressFields;

        protected System.Web.UI.WebControls.Panel pnlContact;
        protected HtmlGenericControl ContactTitleLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tblContact;
        protected System.Web.UI.WebControls.Literal ltrContact;

        protected System.Web.UI.WebControls.Panel pnlInfo;
        protected HtmlGenericControl InfoTitleLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tblInfo;
        protected System.Web.UI.WebControls.Literal ltrInfo;

        //EmployeeControls
        protected System.Web.UI.WebControls.Panel pnlEmployee;
        protected System.Web.UI.HtmlControls.HtmlGenericControl EmployeeTitleLabel;
        protected System.Web.UI.WebControls.GridView EmployeeGrid;
        protected System.Web.UI.WebControls.Button EmployeeNewButton;
        protected System.Web.UI.WebControls.Button RelationButton;
        protected System.Web.UI.WebControls.Button RemoveButton;

        protected System.Web.UI.WebControls.Panel pnlSubcompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl SubcompanyTitleLabel;
        protected System.Web.UI.WebControls.GridView SubcompanyGrid;
        protected System.Web.UI.WebControls.Button SubcompanyNewButton;

        //ParentcompanyControl
        protected System.Web.UI.WebControls.Panel pnlParentcompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl ParentcompanyTitleLabel;
        protected System.Web.UI.WebControls.GridView ParentCompanyGrid;

        //CompanyControl
        protected System.Web.UI.WebControls.Panel pnlCompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl EmployerTitleLabel;
        protected System.Web.UI.WebControls.GridView EmployerGrid;
        protected System.Web.UI.WebControls.Button EmployerNewButton;

        //SaveButton
        protected System.Web.UI.WebControls.Button butSave;
        protected System.Web.UI.WebControls.Button butNew;
        protected System.Web.UI.WebControls.Button butClear;
        protected System.Web.UI.WebControls.Button butDelete;
        protected System.Web.UI.WebControls.Button butSearch;
        protected System.Web.UI.WebControls.Label Labeltest;

        //SearchControl
        protected System.Web.UI.WebControls.Panel SearchPanel;
        protected HtmlGenericControl SearchTitleLabel;
        protected System.Web.UI.WebControls.ImageButton SearchCloseImageButton;

        protected System.Web.UI.WebControls.Label PeopleLabel;
        protected System.Web.UI.WebControls.GridView PeopleGrid;

        protected System.Web.UI.WebControls.Label CompanyLabel;
        protected System.Web.UI.WebControls.GridView CompaniesGrid;

        protected System.Web.UI.WebControls.Button SearchCancelButton;

        //RelationControl
        protected System.Web.UI.WebControls.Panel RelationPanel;
        protected HtmlGenericControl RelationTitleLabel;
        protected System.Web.UI.WebControls.ImageButton RelationCloseImageButton;

        protected HtmlGenericControl RelationTextLabel;

        protected HtmlGenericControl RelationContactIDLabel;
        protected System.Web.UI.WebControls.TextBox RelationContactIDTextBox;

        protected HtmlGenericControl RelationSurNameLabel;
        protected System.Web.UI.WebControls.TextBox RelationSurNameTextBox;

        protected HtmlGenericControl RelationFirstNameLabel;
        protected System.Web.UI.WebControls.TextBox RelationFirstNameTextBox;

        protected HtmlGenericControl RelationEmailLabel;
        protected System.Web.UI.WebControls.TextBox RelationEmailTextBox;

        protected System.Web.UI.WebControls.Button RelationSearchButton;
        protected System.Web.UI.WebControls.Button RelationCancelButton;

        protected System.Web.UI.WebControls.GridView RelationGrid;

        //RemoveControl
        protected System.Web.UI.WebControls.Panel RemovePanel;
        protected HtmlGenericControl RemoveTitleLabel;
        protected System.Web.UI.WebControls.ImageButton RemoveCloseImageButton;

        protected HtmlGenericControl RemoveTextLabel;

        protected System.Web.UI.WebControls.Button RemoveCancelButton;

        protected System.Web.UI.WebControls.GridView RemoveGrid;

        //DeleteControl
        protected System.Web.UI.WebControls.Panel DeletePanel;
        protected HtmlGenericControl DeleteTitleLabel;
        protected System.Web.UI.WebControls.ImageButton DeleteCloseImageButton;

        protected HtmlGenericControl DeleteTextLabel;

        protected System.Web.UI.WebControls.Button DeleteDeleteButton;
        protected System.Web.UI.WebControls.Button DeleteCancelButton;

        //Field Positions
        protected HtmlGenericControl rowCompany;
        protected Literal lblCompany;
        protected RequiredFieldValidator rfvCompany;
        protected System.Web.UI.WebControls.TextBox txbCompany;
        protected System.Web.UI.WebControls.ImageButton imbCompany;

        protected HtmlGenericControl rowSalutationID;
        protected Literal lblSalutationID;
        protected RangeValidator rvaSalutationID;
        protected DropDownList ddlSalutationID;

        protected HtmlGenericControl rowFamiliarSalutation;
        protected Literal lblFamiliarSalutation;
        protected CheckBox ckbFamiliarSalutation;

        protected HtmlGenericControl rowTrackingConfirmation;
        protected Literal lblTrackingConfirmation;
        protected CheckBox ckbTrackingConfirmation;


        protected HtmlGenericControl rowSalutationLongID;
        protected Literal lblSalutationLongID;
        protected RangeValidator rvaSalutationLongID;
        protected DropDownList ddlSalutationLongID;

        protected HtmlGenericControl rowTitleID;
        protected Literal lblTitleID;
        protected RangeValidator rvaTitleID;
        protected DropDownList ddlTitleID;

        protected HtmlGenericControl rowSurName;
        protected Literal lblSurName;
        protected RequiredFieldValidator rfvSurName;
        protected System.Web.UI.WebControls.TextBox txbSurName;
        protected System.Web.UI.WebControls.ImageButton imbSurName;

        protected HtmlGenericControl rowFirstName;
        protected Literal lblFirstName;
        protected RequiredFieldValidator rfvFirstName;
        protected System.Web.UI.WebControls.TextBox txbFirstName;
        protected System.Web.UI.WebControls.ImageButton imbFirstName;

        protected HtmlGenericControl rowadrMiddleName;
        protected Literal lbladrMiddleName;
        protected RequiredFieldValidator rfvadrMiddleName;
        protected System.Web.UI.WebControls.TextBox txbadrMiddleName;

        protected HtmlGenericControl rowPositionID;
        protected Literal lblPositionID;
        protected RangeValidator rvaPositionID;
        protected DropDownList ddlPositionID;

        protected HtmlGenericControl rowadrJob_position;
        protected Literal lbladrJob_position;
        protected RequiredFieldValidator rfvadrJob_position;
        protected System.Web.UI.WebControls.TextBox txbadrJob_position;

        protected HtmlGenericControl rowJobID;
        protected Literal lbljobID;
        protected RangeValidator rvaJobID;
        protected DropDownList ddlJobID;

        protected HtmlGenericControl rowadrJob;
        protected Literal lbladrJob;
        protected RequiredFieldValidator rfvadrJob;
        protected System.Web.UI.WebControls.TextBox txbadrJob;

        protected HtmlGenericControl rowBranchID;
        protected Literal lblBranchID;
        protected RangeValidator rvaBranchID;
        protected DropDownList ddlBranchID;

        protected HtmlGenericControl rowadrBranch;
        protected Literal lbladrBranch;
        protected RequiredFieldValidator rfvadrBranch;
        protected System.Web.UI.WebControls.TextBox txbadrBranch;

        protected HtmlGenericControl rowEmployeeID;
        protected Literal lblEmployeeID;
        protected RangeValidator rvaEmployeeID;
        protected DropDownList ddlEmployeeID;

        protected HtmlGenericControl rowadrEmployee;
        protected Literal lbladrEmployee;
        protected RequiredFieldValidator rfvadrEmployee;
        protected System.Web.UI.WebControls.TextBox txbadrEmployee;

        protected HtmlGenericControl rowDepartementID;
        protected Literal lblDepartementID;
        protected RangeValidator rvaDepartementID;
        protected DropDownList ddlDepartementID;

        protected HtmlGenericControl rowadrDepartement;
        protected Literal lbladrDepartement;
        protected RequiredFieldValidator rfvadrDepartement;
        protected System.Web.UI.WebControls.TextBox txbadrDepartement;

        protected HtmlGenericControl rowDateOfBirth;
        protected Literal lblDateOfBirth;
        protected RequiredFieldValidator rfvDateOfBirth;
        protected System.Web.UI.WebControls.TextBox txbDateOfBirth;

        protected HtmlGenericControl rowCompanyFormation;
        protected Literal lblCompanyFormation;
        protected RequiredFieldValidator rfvCompanyFormation;
        protected System.Web.UI.WebControls.TextBox txbCompanyFormation;

        protected HtmlGenericControl rowSexID;
        protected Literal lblSexID;
        protected RangeValidator rvaSexID;
        protected DropDownList ddlSexID;

        protected HtmlGenericControl rowMaritalStatusID;
        protected Literal lblMaritalStatusID;
        protected RangeValidator rvaMaritalStatusID;
        protected DropDownList ddlMaritalStatusID;

        protected HtmlGenericControl rowInvestorTypeID;
        protected Literal lblInvestorTypeID;
        protected RangeValidator ravInvestorTypeID;
        protected DropDownList ddlInvestorType;

        protected HtmlGenericControl rowadrInvestorType;
        protected Literal lbladrInvestorType;
        protected RequiredFieldValidator rfvadrInvestorType;
        protected System.Web.UI.WebControls.TextBox txbadrInvestorType;
        
        protected HtmlGenericControl rowAddress1;
        protected Literal lblAddress1;
        protected RequiredFieldValidator rfvAddress1;
        protected System.Web.UI.WebControls.TextBox txbAddress1;
        protected System.Web.UI.WebControls.ImageButton imbAddress1;

        protected HtmlGenericControl rowAddress2;
        protected Literal lblAddress2;
        protected RequiredFieldValidator rfvAddress2;
        protected System.Web.UI.WebControls.TextBox txbAddress2;

        protected HtmlGenericControl rowPostBox;
        protected Literal lblPostBox;
        protected RequiredFieldValidator rfvPostBox;
        protected System.Web.UI.WebControls.TextBox txbPostBox;

        protected HtmlGenericControl rowCountryCode;
        protected Literal lblCountryCode;
        protected RangeValidator rvaCountryCode;
        protected DropDownList ddlCountryCode;
        protected System.Web.UI.WebControls.ImageButton imbCountryCode;

        protected HtmlGenericControl rowPostalCode;
        protected Literal lblPostalCode;
        protected RequiredFieldValidator rfvPostalCode;
        protected System.Web.UI.WebControls.TextBox txbPostalCode;

        protected HtmlGenericControl rowCity;
        protected Literal lblCity;
        protected RequiredFieldValidator rfvCity;
        protected System.Web.UI.WebControls.TextBox txbCity;
        protected System.Web.UI.WebControls.ImageButton imbCity;

        protected HtmlGenericControl rowRegion;
        protected Literal lblRegion;
        protected RequiredFieldValidator rfvRegion;
        protected System.Web.UI.WebControls.TextBox txbRegion;

        protected HtmlGenericControl rowadrRegionID;
        protected Literal lbladrRegionID;
        protected RangeValidator rvaadrRegionID;
        protected DropDownList ddladrRegionID;

        protected HtmlGenericControl rowadrDistrict;
        protected Literal lbladrDistrict;
        protected RequiredFieldValidator rfvadrDistrict;
        protected System.Web.UI.WebControls.TextBox txbadrDistrict;

        protected HtmlGenericControl rowadrDistrictID;
        protected Literal lbladrDistrictID;
        protected RangeValidator rvaadrDistrictID;
        protected DropDownList ddladrDistrictID;

        protected HtmlGenericControl rowPhone;
        protected Literal lblPhone;
        protected RequiredFieldValidator rfvPhone;
        protected System.Web.UI.WebControls.TextBox txbPhone;
        protected System.Web.UI.WebControls.ImageButton imbPhone;

        protected HtmlGenericControl rowPhoneCompany;
        protected Literal lblPhoneCompany;
        protected RequiredFieldValidator rfvPhoneCompany;
        protected System.Web.UI.WebControls.TextBox txbPhoneCompany;
        protected System.Web.UI.WebControls.ImageButton imbPhoneCompany;

        protected HtmlGenericControl rowadrPhone3;
        protected Literal lbladrPhone3;
        protected RequiredFieldValidator rfvadrPhone3;
        protected System.Web.UI.WebControls.TextBox txbadrPhone3;
        protected System.Web.UI.WebControls.ImageButton imbPhone3;

        protected HtmlGenericControl rowadrPhone4;
        protected Literal lbladrPhone4;
        protected RequiredFieldValidator rfvadrPhone4;
        protected System.Web.UI.WebControls.TextBox txbadrPhone4;
        protected System.Web.UI.WebControls.ImageButton imbPhone4;

        protected HtmlGenericControl rowadrPhone5;
        protected Literal lbladrPhone5;
        protected RequiredFieldValidator rfvadrPhone5;
        protected System.Web.UI.WebControls.TextBox txbadrPhone5;
        protected System.Web.UI.WebControls.ImageButton imbPhone2;

        protected HtmlGenericControl rowMobile;
        protected Literal lblMobile;
        protected RequiredFieldValidator rfvMobile;
        protected System.Web.UI.WebControls.TextBox txbMobile;
        protected System.Web.UI.WebControls.ImageButton imbMobile;

        protected HtmlGenericControl rowFax;
        protected Literal lblFax;
        protected RequiredFieldValidator rfvFax;
        protected System.Web.UI.WebControls.TextBox txbFax;

        protected HtmlGenericControl rowEmail;
        protected Literal lblEmail;
        protected RequiredFieldValidator rfvEmail;
        protected RegularExpressionValidator rxvEmail;
        protected System.Web.UI.WebControls.TextBox txbEmail;
        protected System.Web.UI.WebControls.ImageButton imbEmail;

        protected HtmlGenericControl rowadrEmail2;
        protected Literal lbladrEmail2;
        protected RequiredFieldValidator rfvadrEmail2;
        protected System.Web.UI.WebControls.TextBox txbadrEmail2;

        protected HtmlGenericControl rowWeb;
        protected Literal lblWeb;
        protected RequiredFieldValidator rfvWeb;
        protected System.Web.UI.WebControls.TextBox txbWeb;
        protected System.Web.UI.WebControls.ImageButton imbWeb;

        protected HtmlGenericControl rowadrWeb2;
        protected Literal lbladrWeb2;
        protected RequiredFieldValidator rfvadrWeb2;
        protected System.Web.UI.WebControls.TextBox txbadrWeb2;
        protected System.Web.UI.WebControls.ImageButton imbWeb2;

        protected HtmlGenericControl rowContactID;
        protected Literal lblContactID;
        protected Label addlblContactID;
        protected System.Web.UI.WebControls.TextBox txbContactID;
        protected System.Web.UI.WebControls.ImageButton imbContactID;

        protected HtmlGenericControl rowPassword;
        protected Literal lblPassword;
        protected RequiredFieldValidator rfvPassword;
        protected System.Web.UI.WebControls.TextBox txbPassword;

        protected HtmlGenericControl rowUsername;
        protected Literal lblUsername;
        protected RequiredFieldValidator rfvUsername;
        protected System.Web.UI.WebControls.TextBox txbUsername;
        protected System.Web.UI.WebControls.ImageButton imbContactUsername;

        protected HtmlGenericControl rowLanguageID;
        protected Literal lblLanguageID;
        protected RangeValidator rvaLanguageID;
        protected DropDownList ddlLanguageID;

        protected HtmlGenericControl rowMailFormatID;
        protected Literal lblMailFormatID;
        protected RangeValidator rvaMailFormatID;
        protected DropDownList ddlMailFormatID;

        protected HtmlGenericControl rowContactStatus;
        protected Literal lblContactStatus;
        protected RangeValidator rvaContactStatus;
        protected DropDownList ddlContactStatus;
        protected System.Web.UI.WebControls.ImageButton imbContactStatus;

        protected HtmlGenericControl rowFormExtAccess;
        protected Literal lblFormExtAccess;
        protected DropDownList ddlFormExtAccess;

        protected HtmlGenericControl rowHashValue;
        protected Literal lblHashValue;
        protected TextBox txHashValue;


        protected HtmlGenericControl rowContactInfoURL;
        protected Literal lblContactInfoURL;
        protected TextBox txContactInfoURL;

        protected HtmlGenericControl rowContactInfoShortURL;
        protected Literal lblContactInfoShortURL;
        protected TextBox txContactInfoShortURL;

        protected HtmlGenericControl rowBounceCounter;
        protected Literal lblBounceCounter;
        protected Label addlblBounceCounter;

        protected HtmlGenericControl rowLastUserID;
        protected Literal lblLastUserID;
        protected Label addlblLastUserID;

        protected HtmlGenericControl rowSubscriberDate;
        protected Literal lblSubscriberDate;
        protected Label addlblSubscriberDate;

        protected HtmlGenericControl rowLastUserDate;
        protected Literal lblLastUserDate;
        protected Label addlblLastUserDate;

        protected HtmlGenericControl rowSource;
        protected Literal lblSource;
        protected Label addlblSource;

        protected HtmlGenericControl rowTestRecipient;
        protected Literal lblTestRecipient;
        protected System.Web.UI.WebControls.CheckBox ckbTestRecipient;

        protected HtmlGenericControl rowPartner;
        protected Literal lblPartner;
        protected System.Web.UI.WebControls.CheckBox chbPartner;

        protected HtmlGenericControl rowadrSupplement1;
        protected Literal lbladrSupplement1;
        protected RequiredFieldValidator rfvadrSupplement1;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement1;
        protected System.Web.UI.WebControls.ImageButton imgSupplement1;

        protected HtmlGenericControl rowadrSupplement2;
        protected Literal lbladrSupplement2;
        protected RequiredFieldValidator rfvadrSupplement2;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement2;
        protected System.Web.UI.WebControls.ImageButton imgSupplement2;

        protected HtmlGenericControl rowadrSupplement3;
        protected Literal lbladrSupplement3;
        protected RequiredFieldValidator rfvadrSupplement3;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement3;
        protected System.Web.UI.WebControls.ImageButton imgSupplement3;

        protected HtmlGenericControl rowadrSupplement4;
        protected Literal lbladrSupplement4;
        protected RequiredFieldValidator rfvadrSupplement4;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement4;
        protected System.Web.UI.WebControls.ImageButton imgSupplement4;

        protected HtmlGenericControl rowadrSupplement5;
        protected Literal lbladrSupplement5;
        protected RequiredFieldValidator rfvadrSupplement5;
        protected System.Web.UI.WebControls.TextBox txbadrSupplement5;
        protected System.Web.UI.WebControls.ImageButton imgSupplement5;

        protected HtmlGenericControl rowadrSupplementID1;
        protected Literal lbladrSupplementID1;
        protected RangeValidator rvadrSupplementID1;
        protected DropDownList ddladrSupplementID1;

        protected HtmlGenericControl rowadrSupplementID2;
        protected Literal lbladrSupplementID2;
        protected RangeValidator rvadrSupplementID2;
        protected DropDownList ddladrSupplementID2;

        protected HtmlGenericControl rowadrSupplementID3;
        protected Literal lbladrSupplementID3;
        protected RangeValidator rvadrSupplementID3;
        protected DropDownList ddladrSupplementID3;

        protected HtmlGenericControl rowadrSupplementID4;
        protected Literal lbladrSupplementID4;
        protected RangeValidator rvadrSupplementID4;
        protected DropDownList ddladrSupplementID4;

        protected HtmlGenericControl rowComment;
        protected Literal lblComment;
        protected System.Web.UI.WebControls.TextBox txbComment;

        /// <summary>
        /// Path that MakeContactInfoUrl appends to the request host and application path.
        /// </summary>
        private const string BaseUrl = "/tool/address/ContactOverview.aspx";

        #region Page_Load
        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Put user code to initialize the page here
            Trace.Write("Punkt1");
            // Starts from language 0, so a failing identity lookup below still leaves a usable
            // value.
            MaskLanguage = 0;

            // ASP.NET query string lookups ignore case, so this test and the later ones spelled
            // ContactID or ContactId read the same value. Without a contact ID the confirm,
            // reject, new-employer, add-relation and remove-relation buttons are hidden.
            if (Request.QueryString["contactid"] == null)
            {
                ConfirmContactButton.Visible = false;
                RejectContactButton.Visible = false;
                EmployerNewButton.Visible = false;
                RelationButton.Visible = false;
                RemoveButton.Visible = false;
            }

            // If the identity cannot supply a UI language, the exception is swallowed and
            // MaskLanguage stays 0.
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
            }

            //ContentUpdate
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            // A missing and an empty value both end as "", so later code only ever compares with
            // "".
            if (Request.QueryString["ContactID"] != null)
            {
                if (Request.QueryString["ContactID"] != "")
                {
                    ContactID = Request.QueryString["ContactID"];
                }
                else
                {
                    ContactID = "";
                }
            }
            else
            {
                ContactID = "";
            }

            if (Request.QueryString["parentID"] != null)
            {
                if (Request.QueryString["parentID"] != "")
                {
                    parentID = Request.QueryString["parentID"];
                }
                else
                {
                    parentID = "";
                }
            }
            else
            {
                parentID = "";
            }

            if (Request.QueryString["childID"] != null)
            {
                if (Request.QueryString["childID"] != "")
                {
                    childID = Request.QueryString["childID"];
                }
                else
                {
                    childID = "";
                }
            }
            else
            {
                childID = "";
            }

            Trace.Write("Punkt3");
            // LocRM supplies the contact field and panel texts, CULabelling the general button and
            // message texts. Both must exist before Labelling, setVisibleFields and
            // setObligatoryFields run, since those read from them.
            LocRM = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
            bagContact = LocRM.GetString("contact");
            CopyToClipBoard = CULabelling.getString("ClipBoardCopyLabel");

            // Fresh objects on every request: nothing from an earlier request survives in them,
            // and form state lives only in the controls' view state.
            this.Contact = new Renmenex.Contact.Contact();
            this.Formfield = new Renmenex.Contact.Formfield();
            // The delete and remove overlays start hidden on every request; their handlers later
            // in the same request may show them again.
            DeletePanel.Visible = false;
            RemovePanel.Visible = false;

            PlzFieldID = this.txbPostalCode.ClientID;
            CityFieldID = this.txbCity.ClientID;

            Trace.Write("Punkt4");
            // Runs on every request, first load and postback alike, so button visibility follows
            // the permissions before any click handler runs.
            InitSecurity();
            Trace.Write("Punkt5");
            
            // Strips every non-digit from the contact ID search box, e.g. "12a 3" becomes "123",
            // so Search can pass it to Convert.ToInt32. An entry without digits becomes "", and
            // Search then does a field search instead.
            txbContactID.Text = Regex.Replace(txbContactID.Text, @"[^\d]", "");

            // Everything in this block runs only on the first request; on postbacks the controls
            // keep their items, texts and selections through view state.
            if (!Page.IsPostBack)
            {
                Labelling();
                Trace.Write("Punkt2");

                // A non-empty ct wins; an empty ct gives "1"; without ct the AddressType setting
                // replaces the default "1".
                if (Request.QueryString["ct"] != null)
                {
                    if (Request.QueryString["ct"] != "")
                    {
                        FormType = Request.QueryString["ct"];
                    }
                    else
                        FormType = "1";
                }
                else
                {
                    FormType = "1";

                    // The setting value is read as a string; Convert.ToInt32 in changetype later
                    // needs it to be numeric.
                    FormType = DB.GetScalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = N'AddressType'").ToString();
                }

                // Both boxes call the client-side PLZLookup with their own client ID whenever
                // their value changes.
                txbPostalCode.Attributes.Add("onchange", "PLZLookup('" + txbPostalCode.ClientID + "')");
                txbCity.Attributes.Add("onchange", "PLZLookup('" + txbCity.ClientID + "')");

                // The hidden box takes the form type now and is overwritten below when a contact
                // is loaded or a relation context applies.
                txbContactType.Text = FormType;
                
                // relationID starts empty. fillFields next binds every dropdown, and it must come
                // before LoadContact, because fillContactFields selects the stored values in those
                // dropdowns.
                relationID = "";

                //Fill Dropdowns
                fillFields();

                // For an existing contact, type "2" binds the company-related grids and keeps "2".
                // Any other stored type, including an empty one, is treated as a person and the
                // box is forced to "1".
                if (ContactID != "")
                {
                    LoadContact(ContactID);
                    txbContactType.Text = this.Contact.ContactTypeID;

                    if (this.Contact.ContactTypeID != "2")
                    {
                        BoundEmployeeGrid();
                        txbContactType.Text = "1";
                        // For a person the PersonTypeB and CompanyTypeA buttons are shown, for a
                        // company PersonTypeA and CompanyTypeB; setimbButtons then reapplies the
                        // company-button setting.
                        setimbButtons(false, true, true, false);

                    }
                    else
                    {
                        BoundSubcompanyGrid();
                        BoundParentcompanyGrid();
                        BoundEmployerGrid();
                        txbContactType.Text = "2";
                        setimbButtons(true, false, false, true);
                    }
                }
                else
                {

                    if (FormType == "1")
                    {
                        setimbButtons(false, true, true, false);
                    }
                    else
                    {
                        setimbButtons(true, false, false, true);
                    }

                    // New contact under a parent: with a type query value (SubcompanyNewButton
                    // sends type=2) it becomes a company and the subcompany and parent grids are
                    // bound. Without it (EmployeeNewButton) it becomes a person with the parent
                    // shown in the employer grid.
                    if (parentID != "")
                    {
                        if (Request.QueryString["type"] != null)
                        {
                            BoundSubcompanyGrid();
                            BoundParentcompanyGrid();
                            txbContactType.Text = "2";
                            setimbButtons(true, false, false, true);

                        }
                        else
                        {
                            BoundEmployerGrid();
                            txbContactType.Text = "1";
                            setimbButtons(false, true, true, false);
                        }

                    }
                    else
                    {
                        // New contact for an existing child (EmployerNewButton sends childID): a
                        // company form with the child shown in the employee grid.
                        if (childID != "")
                        {
                            BoundEmployeeGrid();
                            BoundSubcompanyGrid();
                            BoundParentcompanyGrid();
                            txbContactType.Text = "2";
                            setimbButtons(true, false, false, true);
                        }
                    }
                }

                Trace.Write("Punkt6");
                // On the first request changetype always does its work, because its IsPostBack
                // test lets it through whatever the type.
                changetype(txbContactType.Text);
                Trace.Write("Punkt7");
            }
            else // end not ispostback
            {
                // On postbacks only the external access values are recomputed, since the form
                // chosen in ddlFormExtAccess may have changed. Without a ContactId in the query,
                // null is passed as the ID.
                string contactId = Request.QueryString["ContactId"];

                System.Data.DataTable dtHash = this.Contact.GetHashValueByContactId(contactId);
                if (dtHash != null)
                {
                    txHashValue.Text = GetHashvalue(dtHash);
                    txContactInfoURL.Text = MakeContactInfoUrl(dtHash);
                    txContactInfoShortURL.Text = MakeContactInfoShortUrl(dtHash);
                }
                else
                {
                    txHashValue.Text = "";
                    txContactInfoURL.Text = "";
                    txContactInfoShortURL.Text = "";
                }
            }

            // When the setting is "1" or "2", only a logged-in user whose
            // NewsletterTestPersonSetting flag is true keeps the test-recipient row. fillContact
            // applies the same rule when reading the checkbox.
            string testContactSetting = Renmenex.ContentUpdate.Utility.GetSettingValue("NewsletterTestPersonSetting");

            if (testContactSetting == "1" || testContactSetting == "2")
            {
                LoginUser.Load(Renmenex.ContentUpdate.Identity.ContactId);

                if (!LoginUser.NewsletterTestPersonSetting)
                {
                    if (rowTestRecipient.Visible)
                        rowTestRecipient.Visible = false;
                }
            }

            Trace.Write("Punkt8");
            // Runs after the fields are filled or posted back, because it reads their current
            // values and visibility.
            switchImageButtons();
            Trace.Write("Punkt9");
            // Runs last, so the company type buttons stay hidden when ContactDisableCompanySearch
            // asks for it, whatever setimbButtons did earlier in the request.
            CheckCUKeyAndInvisibleImbCompany();
        }// End Page_Load
        #endregion

        #region BindFieldPosition
        /// <summary>
        /// Writes one list per panel number 1 to 4 into the four literals, built from the
        /// visible-field table loaded by changetype. Without a loaded table it returns at once and
        /// the literals keep their previous text.
        /// </summary>
        public void BindFieldPosition()
        {
            if (DSVisibleFields == null || DSVisibleFields.Tables == null || DSVisibleFields.Tables.Count <= 0)
            {
                return;
            }
            DataTable dt = DSVisibleFields.Tables[0];

            ltrPersonalFields.Text = WritePanel(dt, "1");
            ltrAddressFields.Text = WritePanel(dt, "2");
            ltrContact.Text = WritePanel(dt, "3");
            ltrInfo.Text = WritePanel(dt, "4");
        }

        /// <summary>
        /// Builds one list item for each row of dt that belongs to the given panel, is visible and
        /// is not the contacttypeid field, in table order. The item id is the control's ClientID
        /// followed by "_row", the field name and "_pos". Example: ClientID ctl00_addr with a
        /// visible City row in panel "2" gives an item with id ctl00_addr_rowCity_pos and text City
        /// in the address list.
        /// </summary>
        public string WritePanel(DataTable dt, string panel)
        {
            string RetVal = " \r\n";

            foreach (DataRow r in dt.Rows)
            {
                // visible accepts "1" or any casing of "true". This covers integer and bit columns
                // alike, since a bit value turns into "True" through ToString.
                if (panel.Equals(r["panel"].ToString()) == true && !"contacttypeid".Equals(r["formfield"].ToString().ToLower()) && ("1".Equals(r["visible"].ToString()) || "true".Equals(r["visible"].ToString().ToLower())))
                {
                    RetVal = RetVal + "<li id=\"" + this.ClientID + "_row" + r["formfield"].ToString() + "_pos\" >" + r["formfield"].ToString() + "</li> \r\n";
                }
            }
            return RetVal;
        }

        #endregion

        #region Labelling
        /// <summary>
        /// Sets button, panel, grid header and overlay texts once, on the first request; view state
        /// keeps them afterwards. The grid column indexes must match the column order declared in
        /// the markup, or the Columns lookup throws.
        /// </summary>
        private void Labelling()
        {
            //SaveButton
            butSave.Text = CULabelling.getString("SaveButton");
            // Save, new, cancel, delete and search share one label source (CULabelling) with the
            // overlay buttons, so changing a key there changes every button that uses it.
            butNew.Text = CULabelling.getString("NewEntryButton");
            butClear.Text = CULabelling.getString("CancelButton");
            butDelete.Text = CULabelling.getString("DeleteButton");
            butSearch.Text = CULabelling.getString("SearchButton");

            //Panel
            PersonTitleLabel.InnerText = LocRM.GetString("pnlPerson");
            AddressTitleLabel.InnerText = LocRM.GetString("pnlAddress");
            ContactTitleLabel.InnerText = LocRM.GetString("pnlContact");
            InfoTitleLabel.InnerText = LocRM.GetString("pnlInfo");

            //PeopleGrid
            PeopleGrid.Columns[0].HeaderText = CULabelling.getString("ContactIDLabel");
            // Column 1 of PeopleGrid is the username column that PeopleGrid_PreRender shows or
            // hides.
            PeopleGrid.Columns[1].HeaderText = LocRM.GetString("Username");
            PeopleGrid.Columns[2].HeaderText = LocRM.GetString("SurName");
            PeopleGrid.Columns[3].HeaderText = LocRM.GetString("FirstName");
            PeopleGrid.Columns[4].HeaderText = LocRM.GetString("Company");
            PeopleGrid.Columns[5].HeaderText = LocRM.GetString("City");
            PeopleGrid.Columns[6].HeaderText = LocRM.GetString("EMail");
            PeopleLabel.Text = CULabelling.getString("NaturalPersonsLabel");

            //SearchControl
            SearchTitleLabel.InnerText = CULabelling.getString("SearchLabel");
            SearchCloseImageButton.AlternateText = CULabelling.getString("CloseButton");
            SearchCancelButton.Text = CULabelling.getString("CancelButton");
            CompaniesGrid.Columns[0].HeaderText = CULabelling.getString("ContactIDLabel");
            CompaniesGrid.Columns[1].HeaderText = LocRM.GetString("Company");
            CompaniesGrid.Columns[2].HeaderText = LocRM.GetString("Address1");
            CompaniesGrid.Columns[3].HeaderText = LocRM.GetString("City");
            CompanyLabel.Text = CULabelling.getString("LegalPersonsLabel");

            //EmployeeControls
            EmployeeTitleLabel.InnerText = LocRM.GetString("pnlEmployee");
            EmployeeNewButton.Text = CULabelling.getString("NewMAButton");
            RelationButton.Text = CULabelling.getString("AddButton");
            RemoveButton.Text = CULabelling.getString("RemoveButton");
            EmployeeGrid.Columns[0].HeaderText = LocRM.GetString("ContactID");
            EmployeeGrid.Columns[1].HeaderText = CULabelling.getString("EmployeesLabel");
            EmployeeGrid.Columns[2].HeaderText = "";
            EmployeeGrid.Columns[3].HeaderText = "";

            //SubcompanyControl
            SubcompanyTitleLabel.InnerText = LocRM.GetString("pnlSubcompany");
            SubcompanyGrid.Columns[0].HeaderText = LocRM.GetString("grdID");
            SubcompanyGrid.Columns[1].HeaderText = LocRM.GetString("Company");
            SubcompanyGrid.Columns[2].HeaderText = "";
            SubcompanyNewButton.Text = CULabelling.getString("NewSubcompanyButton");

            //ParentcompanyControl
            ParentcompanyTitleLabel.InnerText = LocRM.GetString("pnlParentcompany");
            ParentCompanyGrid.Columns[0].HeaderText = LocRM.GetString("grdID");
            ParentCompanyGrid.Columns[1].HeaderText = LocRM.GetString("Company");
            ParentCompanyGrid.Columns[2].HeaderText = "";

            //CompanyControl
            EmployerTitleLabel.InnerText = LocRM.GetString("pnlCompany");
            EmployerNewButton.Text = CULabelling.getString("NewMAButton");
            EmployerGrid.Columns[0].HeaderText = LocRM.GetString("grdID");
            EmployerGrid.Columns[1].HeaderText = LocRM.GetString("Company");
            EmployerGrid.Columns[2].HeaderText = "";

            //RelationControl
            RelationTitleLabel.InnerText = CULabelling.getString("RelationsLabel");
            // The relation, remove and delete texts go into InnerHtml, so markup in those label
            // strings is rendered, while the titles use InnerText and appear literally.
            RelationTextLabel.InnerHtml = LocRM.GetString("lblRelation");
            RelationContactIDLabel.InnerText = LocRM.GetString("lblRelationContactID");
            RelationSurNameLabel.InnerText = LocRM.GetString("lblRelationSurname");
            RelationFirstNameLabel.InnerText = LocRM.GetString("lblRelationFirstname");
            RelationEmailLabel.InnerText = LocRM.GetString("lblRelationEmail");
            RelationSearchButton.Text = CULabelling.getString("SearchButton");
            RelationCancelButton.Text = CULabelling.getString("CancelButton");
            RelationGrid.Columns[0].HeaderText = LocRM.GetString("SurName");
            RelationGrid.Columns[1].HeaderText = LocRM.GetString("FirstName");
            RelationGrid.Columns[2].HeaderText = LocRM.GetString("Email");
            RelationGrid.Columns[3].HeaderText = LocRM.GetString("City");
            RelationGrid.Columns[4].HeaderText = "";

            //RemoveControl
            RemoveTitleLabel.InnerText = CULabelling.getString("DeleteRelationLabel");
            RemoveTextLabel.InnerHtml = CULabelling.getString("DeleteRelation2Label");
            RemoveCancelButton.Text = CULabelling.getString("CancelButton");
            RemoveGrid.Columns[0].HeaderText = LocRM.GetString("SurName");
            RemoveGrid.Columns[1].HeaderText = LocRM.GetString("FirstName");
            RemoveGrid.Columns[2].HeaderText = LocRM.GetString("Email");
            RemoveGrid.Columns[3].HeaderText = LocRM.GetString("City");
            RemoveGrid.Columns[4].HeaderText = "";

            //DeleteControl
            DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");
            DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            DeleteDeleteButton.Text = CULabelling.getString("DeleteButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");

            //Workflow buttons
            ConfirmContactButton.InnerText = CULabelling.getString("ConfirmContactButton");
            // The confirm and reject buttons are HtmlButton controls, so their captions are set
            // through InnerText rather than Text.
            RejectContactButton.InnerText = CULabelling.getString("RejectContactButton");
        }
        #endregion

        #region InitSecurity
        /// <summary>
        /// Derives four permissions from the first Contact-class object in the object tree and maps
        /// them to button visibility. It runs on every Page_Load and again after the search overlay
        /// is cancelled, because VisibleDropDown makes all action buttons visible regardless of
        /// rights.
        /// </summary>
        private void InitSecurity()
        {
            //Permissions
            bool blnPermissionDelete = false;
            bool blnPermissionUpdate = false;
            bool blnPermissionAdd = false;
            bool blnPermissionNewEmployee = false;

            // Object 0 is loaded as the root of the tree that is searched below.
            Renmenex.ContentUpdate.Obj clsObjectTree = new Renmenex.ContentUpdate.Obj(0);
            Renmenex.ContentUpdate.Obj ObjContactForm = new Renmenex.ContentUpdate.Obj();

            // Objects is walked from 1 to Count inclusive, so it is indexed from one. The first
            // object whose ClassId is the Contact class wins; if none matches, the empty Obj
            // created above is passed to HasPermission.
            for (int i = 1; i <= clsObjectTree.Objects.Count; i++)
            {
                if (clsObjectTree.Objects[i].ClassId == (int)CUClass.Contact)
                {
                    ObjContactForm = clsObjectTree.Objects[i];
                    break;
                }
            }

            //get the permissions from object
            blnPermissionAdd = HasPermission("Contact-AddNew", ObjContactForm);
            blnPermissionUpdate = HasPermission("Contact-Update", ObjContactForm);
            blnPermissionDelete = HasPermission("Contact-Delete", ObjContactForm);
            blnPermissionNewEmployee = HasPermission("Contact-AddNewEmployee", ObjContactForm);
            
            //save button
            butDelete.Visible = blnPermissionDelete;

            // Adding an employee under a parent (ParentID in the query) needs only the
            // new-employee right. Otherwise, without both the add and the update right, save and
            // cancel are hidden; an existing contact (ContactID present) needs the update right to
            // save and a new one needs the add right.
            if (blnPermissionNewEmployee && Request.QueryString["ParentID"] != null)
            {
                butSave.Visible = true;
            }
            else
            {
                if (!blnPermissionAdd && !blnPermissionUpdate)
                {
                    butSave.Visible = false;
                    butClear.Visible = false;
                }
                else
                {
                    if (Request.QueryString["ContactID"] != null)
                    {
                        butSave.Visible = blnPermissionUpdate;
                    }
                    else
                    {
                        butSave.Visible = blnPermissionAdd;
                    }
                }
            }

            // The new-entry button follows the add right alone.
            butNew.Visible = blnPermissionAdd;

            // The new-employee button appears only for an existing contact and only with the
            // new-employee right.
            if (Request.QueryString["ContactID"] != null)
                EmployeeNewButton.Visible = blnPermissionNewEmployee;
            else
                EmployeeNewButton.Visible = false;
            
            // The new-employer button needs the add right and an existing contact; the second line
            // overrides the first when there is no ContactID.
            EmployerNewButton.Visible = blnPermissionAdd;
            if (Request.QueryString["ContactID"] == null) EmployerNewButton.Visible = false;

        }

        /// <summary>
        /// A right counts as granted when the named event of contactObj has a workflow whose Name
        /// is not null; a null object always gives false.
        /// </summary>
        private bool HasPermission(string eventname, Renmenex.ContentUpdate.Obj contactObj)
        {
            if (contactObj != null)
            {
                if (contactObj.Events[eventname].Workflow.Name != null)
                {
                    return true;
                }
                else
                    return false;
            }
            else
                return false;
        }
        #endregion

        #region fillFields
        private void fillFields()
        {
            // Binds every dropdown for MaskLanguage before a contact is loaded. Changing the
            // country calls the client function __HidePlzSelect.
            FillDdlCountry(false, MaskLanguage);
            this.ddlCountryCode.Attributes.Add("onchange", "JavaScript:__HidePlzSelect()");
            
            //Kommunikation & Sprache & Form
            Renmenex.ContentUpdate.Languages languages = new Renmenex.ContentUpdate.Languages();
            // The language list is loaded with 0 and bound as it is; it has no language fallback
            // in fillContactFields.
            languages.Load(0);
            ddlLanguageID.DataSource = languages;
            ddlLanguageID.DataBind();

            //Personendaten
            FillDdlSalutation(false, MaskLanguage);
            // The long salutation list switches to the DropDownWide CSS class while pressed and
            // back to DropDown on change or blur.
            FillDdlSalutationLong(false, MaskLanguage);
            ddlSalutationLongID.Attributes.Add("onchange", "this.className='DropDown';");
            ddlSalutationLongID.Attributes.Add("onmousedown", "this.className='DropDownWide';");
            ddlSalutationLongID.Attributes.Add("onblur", "this.className='DropDown';");
            FillDdlTitle(false, MaskLanguage);

            //Privat & Betrieblich
            FillDdlPosition(false, MaskLanguage);
            FillDdlJob(false, MaskLanguage);
            FillDdlBranch(false, MaskLanguage);
            // ddlEmployeeID and ddlMailFormatID are bound without a language, so fillContactFields
            // selects their values directly without the fallback refill.
            ddlEmployeeID.DataSource = new EmployeeNumbers();
            ddlEmployeeID.DataBind();
            FillDdlDepartment(false, MaskLanguage);

            FillDdlSex(false, MaskLanguage);
            FillDdlMarialStatus(false, MaskLanguage);
            ddlMailFormatID.DataSource = new Renmenex.Contact.MailFormats(false);
            ddlMailFormatID.DataBind();

            //1-n language depending dropdown lists
            FillDdlContactStatus(MaskLanguage);
            
            // Region, district and the four supplement lists are language dependent and take part
            // in the fallback refill in fillContactFields. The status default that follows selects
            // the third item, as clearContent does.
            FillDdlRegion(false, MaskLanguage);
            FillDdlDistrict(false, MaskLanguage);

            FillDdlSupplementId(MaskLanguage, false, 1);
            FillDdlSupplementId(MaskLanguage, false, 2);
            FillDdlSupplementId(MaskLanguage, false, 3);
            FillDdlSupplementId(MaskLanguage, false, 4);

            //Set Default Value
            ddlContactStatus.SelectedIndex = 2;
            // Investor types get their own blank-item handling in LoadInvestorType. The form list
            // after it shows every form with ActiveHashValue 1 as its name followed by its ID in
            // parentheses; the hash helpers match hash rows against its selected ID.
            LoadInvestorType(MaskLanguage);

            //Form
            //ddlFormExtAccess DropDown form list
            fillDropDownFields(ddlFormExtAccess, "select form_id [ID], formName + ' ('+CAST(form_id AS NVARCHAR(10))+')' [text] FROM NL_FORM WHERE ActiveHashValue = 1") ;
        }

        /// <summary>
        /// Binds a dropdown to a query whose result has columns named text and id, then closes the
        /// reader. DataBind copies the rows into list items, so closing the reader afterwards is
        /// enough.
        /// </summary>
        private void fillDropDownFields(DropDownList ddl, string sqlString)
        {
            SqlDataReader dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, sqlString);
            ddl.DataSource = dr;
            ddl.DataTextField = "text";
            ddl.DataValueField = "id";
            ddl.DataBind();
            dr.Close();
        }

        /// <summary>
        /// Lists active investor types for one language, trimmed and sorted by name, and makes sure
        /// a blank choice with value "0" exists at the top.
        /// </summary>
        private void LoadInvestorType(int language_id)
        {
            ddlInvestorType.Items.Clear();

            string strSQL = "Select InvestorType_Id as id, LTRIM(Rtrim(InvestorType)) as text \r\n" +
                            "                                        From NL_InvestorType \r\n" +
                            "                                        Where status = 1 AND fk_language_id = " + language_id.ToString() + "\r\n" +
                            "                                        Order By InvestorType ASC";

            fillDropDownFields(ddlInvestorType, strSQL);

            if (ddlInvestorType.Items.Count == 0)
                ddlInvestorType.Items.Insert(0, new ListItem("", "0"));
            else
            {
                // The blank item is added when the list is empty, or when no item has value "0"
                // and none has empty text; an existing item with either is taken as the blank
                // choice.
                if (ddlInvestorType.Items.FindByValue("0") == null && ddlInvestorType.Items.FindByText("") == null)
                    ddlInvestorType.Items.Insert(0, new ListItem("", "0"));
            }
        }

        /// <summary>
        /// Copies every form field into this.Contact and leaves properties the form does not cover
        /// untouched, which is why savefields loads an existing contact before calling this. Text
        /// fields pass through replace without wildcard conversion, so each apostrophe becomes a
        /// backtick. Unselected dropdowns give "0" through GetSelectedValue.
        /// </summary>
        private void fillContact(bool fillCode)
        {
            if (this.Contact == null)
            {
                this.Contact = new Renmenex.Contact.Contact();
            }

            // The type comes from the hidden box, so a type switch made earlier in the request is
            // what gets saved.
            this.Contact.ContactTypeID = txbContactType.Text;
            this.Contact.SalutationID = GetSelectedValue(ddlSalutationID, "0");
            this.Contact.SalutationLongID = GetSelectedValue(ddlSalutationLongID, "0");
            this.Contact.TitleID = GetSelectedValue(ddlTitleID, "0");
            this.Contact.SurName = replace(txbSurName.Text, false);
            this.Contact.Middlename = replace(txbadrMiddleName.Text, false);
            this.Contact.FirstName = replace(txbFirstName.Text, false);
            this.Contact.Company = replace(txbCompany.Text, false);
            this.Contact.PositionID = GetSelectedValue(ddlPositionID, "0");
            this.Contact.JobPosition = replace(txbadrJob_position.Text, false);
            this.Contact.JobID = GetSelectedValue(ddlJobID, "0"); ;
            this.Contact.Job = replace(txbadrJob.Text, false);
            this.Contact.BranchID = GetSelectedValue(ddlBranchID, "0"); ;
            this.Contact.Branch = replace(txbadrBranch.Text, false);
            this.Contact.EmployeeID = GetSelectedValue(ddlEmployeeID, "0"); ;
            this.Contact.Employee = replace(txbadrEmployee.Text, false);
            this.Contact.DepartementID = GetSelectedValue(ddlDepartementID, "0"); ;
            this.Contact.Departement = replace(txbadrDepartement.Text, false);
            this.Contact.DateOfBirth = replace(txbDateOfBirth.Text, false);
            this.Contact.CompanyFormation = replace(txbCompanyFormation.Text, false);
            this.Contact.SexID = GetSelectedValue(ddlSexID, "0"); ;
            this.Contact.MaritalStatusID = GetSelectedValue(ddlMaritalStatusID, "0"); ;

            //InvestorType
            this.Contact.InvestorTypeID = GetSelectedValue(ddlInvestorType, "0"); ;
            this.Contact.InvestorType = replace(txbadrInvestorType.Text, false);

            this.Contact.Address1 = replace(txbAddress1.Text, false);
            this.Contact.Address2 = replace(txbAddress2.Text, false);
            this.Contact.PostBox = replace(txbPostBox.Text, false);
            this.Contact.CountryCode = GetSelectedValue(ddlCountryCode, "0"); ;
            this.Contact.PostalCode = replace(txbPostalCode.Text, false);
            this.Contact.City = replace(txbCity.Text, false);
            this.Contact.Region = replace(txbRegion.Text, false);
            this.Contact.RegionID = GetSelectedValue(ddladrRegionID, "0"); ;
            this.Contact.District = replace(txbadrDistrict.Text, false);
            this.Contact.DistrictID = GetSelectedValue(ddladrDistrictID, "0"); ;
            // Phone, mobile and fax numbers get a space instead of each apostrophe rather than a
            // backtick.
            this.Contact.Phone = txbPhone.Text.Replace("'", " ");
            this.Contact.PhoneCompany = txbPhoneCompany.Text.Replace("'", " ");
            this.Contact.Phone3 = txbadrPhone3.Text.Replace("'", " ");
            this.Contact.Phone4 = txbadrPhone4.Text.Replace("'", " ");
            this.Contact.Phone5 = txbadrPhone5.Text.Replace("'", " ");
            this.Contact.Mobile = txbMobile.Text.Replace("'", " ");
            this.Contact.Fax = txbFax.Text.Replace("'", " ");
            // Email, second email, web, password and username are copied unchanged, without
            // replace.
            this.Contact.Email = txbEmail.Text;
            this.Contact.Email2 = txbadrEmail2.Text;
            this.Contact.Web = txbWeb.Text;
            this.Contact.Password = txbPassword.Text;
            this.Contact.LanguageID = GetSelectedValue(ddlLanguageID, "0"); ;
            this.Contact.MailFormatID = GetSelectedValue(ddlMailFormatID, "0"); ;
            this.Contact.ContactStatus = GetSelectedValue(ddlContactStatus, "0"); ;
            this.Contact.Comment = replace(txbComment.Text, false);
            // The logged-in contact's ID is recorded as last editor on every fill, including fills
            // done only for searching.
            this.Contact.LastUserID = Renmenex.ContentUpdate.Identity.ContactId.ToString();
            
            //Update test recipient without NewsletterTestPersonSetting
            string testContactSetting = Renmenex.ContentUpdate.Utility.GetSettingValue("NewsletterTestPersonSetting");
            // With the setting at "1" or "2" the checkbox is taken over only for users flagged
            // through LoginUser, and others leave the stored value unchanged. Without the setting
            // every user sets it.
            if (testContactSetting == "1" || testContactSetting == "2")
            {
                if (LoginUser.NewsletterTestPersonSetting)
                    this.Contact.TestRecipient = ckbTestRecipient.Checked;
            }
            else
            {
                this.Contact.TestRecipient = ckbTestRecipient.Checked;
            }

            this.Contact.Supplement1 = replace(txbadrSupplement1.Text, false);
            this.Contact.Supplement2 = replace(txbadrSupplement2.Text, false);
            this.Contact.Supplement3 = replace(txbadrSupplement3.Text, false);
            this.Contact.Supplement4 = replace(txbadrSupplement4.Text, false);
            this.Contact.Supplement5 = replace(txbadrSupplement5.Text, false);
            this.Contact.Supplement1ID = GetSelectedValue(ddladrSupplementID1, "0"); ;
            this.Contact.Supplement2ID = GetSelectedValue(ddladrSupplementID2, "0"); ;
            this.Contact.Supplement3ID = GetSelectedValue(ddladrSupplementID3, "0"); ;
            this.Contact.Supplement4ID = GetSelectedValue(ddladrSupplementID4, "0"); ;
            this.Contact.Username = txbUsername.Text;

            // Partner is always taken from its checkbox, unlike FamiliarSalutation and
            // TrackingConfirmation below.
            this.Contact.Partner = chbPartner.Checked;

            // A code is generated only when the contact has none, so an existing contact keeps its
            // code across saves.
            if(String.IsNullOrEmpty(this.Contact.Code))
            { 
                this.Contact.generateCode();
            }

            // An empty source becomes "admin"; a loaded contact that already has a source keeps
            // it.
            if (String.IsNullOrEmpty(this.Contact.Source))
            {
                this.Contact.Source = "admin";
            }

            // Set the FamiliarSalutation/TrackingConfirmation property only if its label is visible
            if (lblFamiliarSalutation.Visible)
            {
                // While the row is hidden the property keeps what Load read, so a hidden checkbox
                // never resets the stored value; the same holds for TrackingConfirmation.
                this.Contact.FamiliarSalutation = ckbFamiliarSalutation.Checked;
            }

            if (lblTrackingConfirmation.Visible)
            {
                this.Contact.TrackingConfirmation = ckbTrackingConfirmation.Checked;
            }
        }
        #endregion

        #region fillContactFields
        /// <summary>
        /// Pushes the loaded this.Contact into the form. Language-dependent dropdowns first try the
        /// list already bound for MaskLanguage. If the stored ID is absent there, the list is
        /// rebound in the contact's own language and, when found, the ID is selected and the
        /// dropdown disabled; if still absent, the list is rebound in MaskLanguage with nothing
        /// selected. A stored ID of "0" skips all of this and keeps the current selection.
        /// </summary>
        private void fillContactFields()
        {
            // An empty ContactID means nothing was loaded; only the not-found message is set then.
            if (this.Contact.ContactID != "")
            {
                // An empty language becomes -1 for the fallback lists; any other value must be
                // numeric or Convert.ToInt32 throws.
                int iLang = this.Contact.LanguageID.Equals("")? -1: Convert.ToInt32(this.Contact.LanguageID);

                if (this.Contact.SalutationID != "0")
                {
                    // Example: form in language 1, contact in language 2 with salutation 7, which
                    // only the language 2 list holds. The first check fails, the language 2 list
                    // contains 7, so 7 is selected and the dropdown disabled; had 7 been missing
                    // there too, the language 1 list returns with nothing selected.
                    if (!SetAndCheckSelectedValue(ddlSalutationID, this.Contact.SalutationID))
                    {
                        FillDdlSalutation(false, iLang);
                        if (SetAndCheckSelectedValue(ddlSalutationID, this.Contact.SalutationID))
                        {
                            ddlSalutationID.Enabled = false;
                        }
                        else
                        {
                            FillDdlSalutation(false, MaskLanguage);
                            // Only the salutation fallback adds a blank "0" item, because
                            // rebinding replaced all items before the selection is cleared.
                            ddlSalutationID.Items.Insert(0, new ListItem("", "0"));
                            ddlSalutationID.SelectedIndex = -1; //no selection
                        } 
                    }
                }
                SetSelectedValue(ddlSalutationLongID, this.Contact.SalutationLongID); //This dropdown is not language depending!

                if (this.Contact.TitleID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlTitleID, this.Contact.TitleID))
                    {
                        FillDdlTitle(false, iLang);
                        if (SetAndCheckSelectedValue(ddlTitleID, this.Contact.TitleID))
                        {
                            ddlTitleID.Enabled = false;
                        }
                        else
                        {
                            FillDdlTitle(false, MaskLanguage);
                            ddlTitleID.SelectedIndex = -1; //no selection
                        }
                    }
                }
                    

                txbSurName.Text = this.Contact.SurName;
                txbFirstName.Text = this.Contact.FirstName;
                txbadrMiddleName.Text = this.Contact.Middlename;
                txbCompany.Text = this.Contact.Company;

                if (this.Contact.PositionID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlPositionID, this.Contact.PositionID))
                    {
                        FillDdlPosition(false, iLang);
                        if (SetAndCheckSelectedValue(ddlPositionID, this.Contact.PositionID))
                        {
                            ddlPositionID.Enabled = false;
                        }
                        else
                        {
                            FillDdlPosition(false, MaskLanguage);
                            ddlPositionID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                txbadrJob_position.Text = this.Contact.JobPosition;

                if (this.Contact.JobID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlJobID, this.Contact.JobID))
                    {
                        FillDdlJob(false, iLang);
                        if (SetAndCheckSelectedValue(ddlJobID, this.Contact.JobID))
                        {
                            ddlJobID.Enabled = false;
                        }
                        else
                        {
                            FillDdlJob(false, MaskLanguage);
                            ddlJobID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                txbadrJob.Text = this.Contact.Job;

                if (this.Contact.BranchID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlBranchID, this.Contact.BranchID))
                    {
                        FillDdlBranch(false, iLang);
                        if (SetAndCheckSelectedValue(ddlBranchID, this.Contact.BranchID))
                        {
                            ddlBranchID.Enabled = false;
                        }
                        else
                        {
                            FillDdlBranch(false, MaskLanguage);
                            ddlBranchID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                txbadrBranch.Text = this.Contact.Branch;
                SetSelectedValue(ddlEmployeeID, this.Contact.EmployeeID); //This dropdown is not language depending!
                txbadrEmployee.Text = this.Contact.Employee;

                if (this.Contact.DepartementID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlDepartementID, this.Contact.DepartementID))
                    {
                        FillDdlDepartment(false, iLang);
                        if (SetAndCheckSelectedValue(ddlDepartementID, this.Contact.DepartementID))
                        {
                            ddlDepartementID.Enabled = false;
                        }
                        else
                        {
                            FillDdlDepartment(false, MaskLanguage);
                            ddlDepartementID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                txbadrDepartement.Text = this.Contact.Departement;

                // The stored birth date is parsed with the DafeOfBirthFormat setting and shown in
                // the current culture's short date format. Example: format yyyyMMdd and stored
                // 19800215 show as 2/15/1980 under en-US. Without a setting, or when parsing
                // fails, the stored text is shown as it is.
                string dateFormat = Renmenex.ContentUpdate.Utility.GetSettingValue("DafeOfBirthFormat");
                DateTime dateTime = DateTime.Now;
                if (!String.IsNullOrEmpty(dateFormat) && DateTime.TryParseExact(this.Contact.DateOfBirth, dateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dateTime))
                {
                    this.txbDateOfBirth.Text = dateTime.ToShortDateString();
                }
                else
                {
                    this.txbDateOfBirth.Text = this.Contact.DateOfBirth;
                }

                txbCompanyFormation.Text = this.Contact.CompanyFormation;

                if (this.Contact.SexID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlSexID, this.Contact.SexID))
                    {
                        FillDdlSex(false, iLang);
                        if (SetAndCheckSelectedValue(ddlSexID, this.Contact.SexID))
                        {
                            ddlSexID.Enabled = false;
                        }
                        else
                        {
                            FillDdlSex(false, MaskLanguage);
                            ddlSexID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                if (this.Contact.MaritalStatusID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlMaritalStatusID, this.Contact.MaritalStatusID))
                    {
                        FillDdlMarialStatus(false, iLang);
                        if (SetAndCheckSelectedValue(ddlMaritalStatusID, this.Contact.MaritalStatusID))
                        {
                            ddlMaritalStatusID.Enabled = false;
                        }
                        else
                        {
                            FillDdlMarialStatus(false, MaskLanguage);
                            ddlMaritalStatusID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                //InvestorType
                SetSelectedValue(ddlInvestorType, this.Contact.InvestorTypeID);
                txbadrInvestorType.Text = this.Contact.InvestorType;

                txbAddress1.Text = this.Contact.Address1;
                txbAddress2.Text = this.Contact.Address2;
                txbPostBox.Text = this.Contact.PostBox;

                if (this.Contact.CountryCode != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlCountryCode, this.Contact.CountryCode))
                    {
                        FillDdlCountry(false, iLang);
                        if (SetAndCheckSelectedValue(ddlCountryCode, this.Contact.CountryCode))
                        {
                            ddlCountryCode.Enabled = false;
                        }
                        else
                        {
                            FillDdlCountry(false, MaskLanguage);
                            ddlCountryCode.SelectedIndex = -1; //no selection
                        }
                    }
                }

                txbPostalCode.Text = this.Contact.PostalCode;
                txbCity.Text = this.Contact.City;
                txbRegion.Text = this.Contact.Region;

                if (this.Contact.RegionID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrRegionID, this.Contact.RegionID))
                    {
                        FillDdlRegion(false, iLang);
                        if (SetAndCheckSelectedValue(ddladrRegionID, this.Contact.RegionID))
                        {
                            ddladrRegionID.Enabled = false;
                        }
                        else
                        {
                            FillDdlRegion(false, MaskLanguage);
                            ddladrRegionID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                txbadrDistrict.Text = this.Contact.District;

                if (this.Contact.DistrictID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrDistrictID, this.Contact.DistrictID))
                    {
                        FillDdlDistrict(false, iLang);
                        if (SetAndCheckSelectedValue(ddladrDistrictID, this.Contact.DistrictID))
                        {
                            ddladrDistrictID.Enabled = false;
                        }
                        else
                        {
                            FillDdlDistrict(false, MaskLanguage);
                            ddladrDistrictID.SelectedIndex = -1; //no selection
                        }
                    }
                }

                txbPhone.Text = this.Contact.Phone;
                txbPhoneCompany.Text = this.Contact.PhoneCompany;
                txbadrPhone3.Text = this.Contact.Phone3;
                txbadrPhone4.Text = this.Contact.Phone4;
                txbadrPhone5.Text = this.Contact.Phone5;
                txbMobile.Text = this.Contact.Mobile;
                txbFax.Text = this.Contact.Fax;
                txbEmail.Text = this.Contact.Email;

                if (this.Contact.Email != "")
                {
                    mailto = "<a href=\"mailto:" + HttpUtility.HtmlAttributeEncode(this.Contact.Email) + "\"><img src=\"../img/class/class11.gif\" border=\"0\"></a>";
                }
                else
                    mailto = "";

                txbadrEmail2.Text = this.Contact.Email2;
                txbWeb.Text = this.Contact.Web;

                if (this.Contact.Web != "")
                {
                    webto = "<a href=\"http://" + HttpUtility.HtmlAttributeEncode(this.Contact.Web) + "\" target=\"_window\"><img src=\"../img/icon/web.png\" border=\"0\"></a>";
                }
                else
                    webto = "";

                txbadrWeb2.Text = this.Contact.Web2;
                // The ID goes into both the editable box and the label. savefields and
                // Delete_Click test the label, while DeleteDeleteButton_Click and
                // SubcompanyGrid_RowDeleting read the box.
                txbContactID.Text = this.Contact.ContactID;
                addlblContactID.Text = this.Contact.ContactID;
                txbPassword.Text = this.Contact.Password;
                addlblSubscriberDate.Text = this.Contact.SubscriberDate;
                // Language and mail format have no fallback: a value missing from the list leaves
                // the earlier selection in place.
                SetSelectedValue(ddlLanguageID, this.Contact.LanguageID);
                SetSelectedValue(ddlMailFormatID, this.Contact.MailFormatID);

                if (this.Contact.ContactStatus != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlContactStatus, this.Contact.ContactStatus))
                    {
                        FillDdlContactStatus(iLang);
                        if (SetAndCheckSelectedValue(ddlContactStatus, this.Contact.ContactStatus))
                        {
                            ddlContactStatus.Enabled = false;
                        }
                        else
                        {
                            FillDdlContactStatus(MaskLanguage);
                            ddlContactStatus.SelectedIndex = -1; //no selection
                        }
                    }
                }

                // Same external access values as in the postback branch of Page_Load, but only a
                // table with rows is used; otherwise the three boxes are emptied.
                DataTable dtHash = this.Contact.GetHashValueByContactId(this.Contact.ContactID);
                if (dtHash != null && dtHash.Rows.Count > 0)
                {
                    txHashValue.Text = GetHashvalue(dtHash);
                    txContactInfoURL.Text = MakeContactInfoUrl(dtHash);
                    txContactInfoShortURL.Text = MakeContactInfoShortUrl(dtHash);
                }
                else
                {
                    txHashValue.Text = string.Empty;
                    txContactInfoURL.Text = string.Empty;
                    txContactInfoShortURL.Text = string.Empty;
                }


                txbComment.Text = this.Contact.Comment;
                addlblBounceCounter.Text = this.Contact.BounceCounter;
                // The last editor's username is found by loading that editor as a separate
                // contact.
                addlblLastUserID.Text = new Renmenex.Contact.Contact(this.Contact.LastUserID).Username;
                addlblLastUserDate.Text = this.Contact.LastUserDate;
                addlblSource.Text = this.Contact.Source;
                ckbTestRecipient.Checked = this.Contact.TestRecipient;

                chbPartner.Checked = this.Contact.Partner;

                //Supplements can have different setted languages
                txbadrSupplement1.Text = this.Contact.Supplement1;
                txbadrSupplement2.Text = this.Contact.Supplement2;
                txbadrSupplement3.Text = this.Contact.Supplement3;
                txbadrSupplement4.Text = this.Contact.Supplement4;
                txbadrSupplement5.Text = this.Contact.Supplement5;

                if (this.Contact.Supplement1ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID1, this.Contact.Supplement1ID))
                    {
                        FillDdlSupplementId(iLang, false, 1);
                        if (SetAndCheckSelectedValue(ddladrSupplementID1, this.Contact.Supplement1ID))
                        {
                            ddladrSupplementID1.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 1);
                            ddladrSupplementID1.SelectedIndex = -1; //no selection
                        }
                    }
                }

                if (this.Contact.Supplement2ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID2, this.Contact.Supplement2ID))
                    {
                        FillDdlSupplementId(iLang, false, 2);
                        if (SetAndCheckSelectedValue(ddladrSupplementID2, this.Contact.Supplement2ID))
                        {
                            ddladrSupplementID2.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 2);
                            ddladrSupplementID2.SelectedIndex = -1; //no selection
                        }
                    }
                }

                if (this.Contact.Supplement3ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID3, this.Contact.Supplement3ID))
                    {
                        FillDdlSupplementId(iLang, false, 3);
                        if (SetAndCheckSelectedValue(ddladrSupplementID3, this.Contact.Supplement3ID))
                        {
                            ddladrSupplementID3.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 3);
                            ddladrSupplementID3.SelectedIndex = -1; //no selection
                        }
                    }
                }

                if (this.Contact.Supplement4ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID4, this.Contact.Supplement4ID))
                    {
                        FillDdlSupplementId(iLang, false, 4);
                        if (SetAndCheckSelectedValue(ddladrSupplementID4, this.Contact.Supplement4ID))
                        {
                            ddladrSupplementID4.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 4);
                            ddladrSupplementID4.SelectedIndex = -1; //no selection
                        }
                    }
                }

                // Clears the not-found message left by an earlier failed load.
                txbUsername.Text = this.Contact.Username;

                lblMsgText.Text = "";

                // Adding and removing relations is only offered for a contact named in the query
                // string.
                if (Request.QueryString["ContactID"] != null)
                {
                    RelationButton.Visible = true;
                    RemoveButton.Visible = true;
                }

                //Buttons
                if (this.Contact.ContactStatus == "2")
                {
                    // For status "2" the same Contact-class object lookup as in InitSecurity is
                    // repeated, to read that object's workflow events.
                    Renmenex.ContentUpdate.Obj clsObjectTree = new Renmenex.ContentUpdate.Obj(0);
                    Renmenex.ContentUpdate.Obj ObjContactForm = new Renmenex.ContentUpdate.Obj();

                    for (int i = 1; i <= clsObjectTree.Objects.Count; i++)
                    {
                        if (clsObjectTree.Objects[i].ClassId == (int)CUClass.Contact)
                        {
                            ObjContactForm = clsObjectTree.Objects[i];
                            break;
                        }
                    }

                    // The confirm and reject buttons appear when the ConfirmContact event has a
                    // workflow with Id above 0; both call opencontactworkflowwindow with the
                    // object ID, the contact ID and the event name.
                    if (ObjContactForm.Events["ConfirmContact"].Workflow.Id > 0)
                    {
                        ConfirmContactButton.Visible = true;
                        RejectContactButton.Visible = true;

                        ConfirmContactButton.Attributes.Add("onclick", "opencontactworkflowwindow('" + ObjContactForm.Id + "', '" + this.Contact.ContactID + "', 'ConfirmContact')");
                        RejectContactButton.Attributes.Add("onclick", "opencontactworkflowwindow('" + ObjContactForm.Id + "', '" + this.Contact.ContactID + "', 'RejectContact')");
                    }
                }
                
                //Set the value only if the checkbox is visible
                if (rowTrackingConfirmation.Visible)
                {
                    // A null TrackingConfirmation or FamiliarSalutation shows as unchecked.
                    this.ckbTrackingConfirmation.Checked = this.Contact.TrackingConfirmation.HasValue ? this.Contact.TrackingConfirmation.Value : false;
                }

                if (rowFamiliarSalutation.Visible)
                {
                    this.ckbFamiliarSalutation.Checked = this.Contact.FamiliarSalutation.HasValue ? this.Contact.FamiliarSalutation.Value : false;
                }
            }
            else
                lblMsgText.Text = LocRM.GetString("messageSearchID");

            // Always refreshes the mail, web and copy links and the script literals, also after a
            // failed load.
            switchImageButtons();
        }

        /// <summary>
        /// Returns the contact overview URL for the form selected in ddlFormExtAccess. The first
        /// hash row whose FormDefinitionId equals the selected value gives host, application path
        /// and BaseUrl, with the row's Hash as the hash parameter. No selection, no matching row or
        /// any exception gives "".
        /// </summary>
        private string MakeContactInfoUrl(DataTable dtHash)
        {

            if (ddlFormExtAccess.SelectedItem != null)
            {
                try
                {
                    if (dtHash.Rows.Count > 0)
                    {
                        foreach (DataRow dr in dtHash.Rows)
                        {
                            if (dr["FormDefinitionId"].ToString() == this.ddlFormExtAccess.SelectedValue)
                            {
                                string url = string.Format("{0}?hash={1}", BaseUrl, dr["Hash"].ToString());
                                // No scheme is added: host example.org, application path /cms and
                                // hash abc give
                                // example.org/cms/tool/address/ContactOverview.aspx?hash=abc.
                                url = string.Format("{0}{1}{2}", Request.Url.Host, Request.ApplicationPath, url.Trim());

                                return url;
                            }
                        }
                    }

                }
                catch (Exception)
                {

                }
            }

            return "";

        }

        private string GetPublicUrlWithoutHost()
        {
            string result = Renmenex.ContentUpdate.Utility.GetPublicUrl().ToLower();

            result = result.Replace("http://", "").Replace("https://", "");

            return result;
        }

        private string MakeContactInfoShortUrl(DataTable dtHash)
        {
            if (this.ddlFormExtAccess.SelectedItem != null)
            {
                try
                {
                    if (dtHash.Rows.Count > 0)
                    {
                        foreach (DataRow dr in dtHash.Rows)
                        {
                            if (dr["FormDefinitionId"].ToString() == this.ddlFormExtAccess.SelectedValue)
                            {

                                string host = GetPublicUrlWithoutHost();

                                string baseUrl = "/db/";
                                string url = string.Format("{0}?dh={1}", baseUrl, dr["Hash"].ToString());
                                url = string.Format("{0}{1}", host, url.Trim());

                                return url;
                            }
                        }
                    }

                }
                catch (Exception)
                {

                }
            }

            return "";

        }
        #endregion

        #region clear
        /// <summary>
        /// Empties every input, resets the dropdown selections and the status default, blanks the
        /// info labels and hides the result grids and relation buttons. The contact type box, the
        /// hash boxes and the web link snippet are left alone.
        /// </summary>
        private void clearContent()
        {
            // The whole body sits in one try, so an exception stops the clearing at that field and
            // is swallowed.
            try
            {
                ddlSalutationID.SelectedIndex = -1;
                ddlSalutationLongID.SelectedIndex = -1;
                ddlTitleID.SelectedIndex = -1;
                txbSurName.Text = "";
                txbFirstName.Text = "";
                txbadrMiddleName.Text = "";
                txbCompany.Text = "";
                ddlPositionID.SelectedIndex = -1;
                txbadrJob_position.Text = "";
                ddlJobID.SelectedIndex = -1;
                txbadrJob.Text = "";
                ddlBranchID.SelectedIndex = -1;
                txbadrBranch.Text = "";
                ddlEmployeeID.SelectedIndex = -1;
                txbadrEmployee.Text = "";
                ddlDepartementID.SelectedIndex = -1;
                txbadrDepartement.Text = "";
                txbDateOfBirth.Text = "";
                txbCompanyFormation.Text = "";
                ddlSexID.SelectedIndex = -1;
                ddlMaritalStatusID.SelectedIndex = -1;
                txbAddress1.Text = "";
                txbAddress2.Text = "";
                txbPostBox.Text = "";
                ddlCountryCode.SelectedIndex = -1;
                txbPostalCode.Text = "";
                txbCity.Text = "";
                txbRegion.Text = "";
                ddladrRegionID.SelectedIndex = -1;
                txbadrDistrict.Text = "";
                ddladrDistrictID.SelectedIndex = -1;
                txbPhone.Text = "";
                txbPhoneCompany.Text = "";
                txbadrPhone3.Text = "";
                txbadrPhone4.Text = "";
                txbadrPhone5.Text = "";
                txbMobile.Text = "";
                txbFax.Text = "";
                txbEmail.Text = "";
                txbadrEmail2.Text = "";
                mailto = "";
                txbWeb.Text = "";
                txbadrWeb2.Text = "";
                txbContactID.Text = "";
                addlblContactID.Text = "";
                txbPassword.Text = "";
                addlblSubscriberDate.Text = "";
                ddlLanguageID.SelectedIndex = -1;
                ddlMailFormatID.SelectedIndex = -1;
                ddlContactStatus.SelectedIndex = 2; // complet profile 
                txbComment.Text = "";
                addlblBounceCounter.Text = "";
                addlblLastUserID.Text = "";
                addlblLastUserDate.Text = "";
                addlblSource.Text = "";
                ckbTestRecipient.Checked = false;
                chbPartner.Checked = false;
                txbadrSupplement1.Text = "";
                txbadrSupplement2.Text = "";
                txbadrSupplement3.Text = "";
                txbadrSupplement4.Text = "";
                txbadrSupplement5.Text = "";
                ddladrSupplementID1.SelectedIndex = -1;
                ddladrSupplementID2.SelectedIndex = -1;
                ddladrSupplementID3.SelectedIndex = -1;
                ddladrSupplementID4.SelectedIndex = -1;
                txbUsername.Text = "";
                lblMsgText.Text = "";
                lblMsgInfo.Text = "";
                CompaniesGrid.Visible = false;
                PeopleGrid.Visible = false;

                RelationButton.Visible = false;
                RemoveButton.Visible = false;
            }
            catch
            {
            }
        }

        /// <summary>
        /// Shows or hides the people and company result grids together with their labels.
        /// </summary>
        private void visibleGrid(bool resultEmployee, bool resultCompany, bool relationEmployee, bool relationCompany)
        {
            PeopleGrid.Visible = resultEmployee;
            PeopleLabel.Visible = resultEmployee;

            CompaniesGrid.Visible = resultCompany;
            CompanyLabel.Visible = resultCompany;
        }

        /// <summary>
        /// Hides or shows every dropdown, the field search buttons and all five action buttons
        /// together, then reruns changetype for contactType. The overlays use it while open;
        /// showing makes the action buttons visible regardless of permissions.
        /// </summary>
        private void ddlVisible(bool setting, string contactType)
        {
            ddlSalutationID.Visible = setting;
            ddlSalutationLongID.Visible = setting;
            ddlTitleID.Visible = setting;
            ddlPositionID.Visible = setting;
            ddlJobID.Visible = setting;
            ddlBranchID.Visible = setting;
            ddlEmployeeID.Visible = setting;
            ddlDepartementID.Visible = setting;
            ddlSexID.Visible = setting;
            ddlMaritalStatusID.Visible = setting;
            ddlCountryCode.Visible = setting;
            ddlLanguageID.Visible = setting;
            ddlMailFormatID.Visible = setting;
            ddlContactStatus.Visible = setting;
            ddladrDistrictID.Visible = setting;
            ddladrRegionID.Visible = setting;
            ddladrSupplementID1.Visible = setting;
            ddladrSupplementID2.Visible = setting;
            ddladrSupplementID3.Visible = setting;
            ddladrSupplementID4.Visible = setting;
            ddlInvestorType.Visible = setting;

            imbSurName.Visible = setting;
            imbFirstName.Visible = setting;
            imbCompany.Visible = setting;
            imbCountryCode.Visible = setting;
            imbCity.Visible = setting;
            imbEmail.Visible = setting;
            imbContactID.Visible = setting;
            imbContactStatus.Visible = setting;

            butDelete.Visible = setting;
            butClear.Visible = setting;
            butSave.Visible = setting;
            butNew.Visible = setting;
            butSearch.Visible = setting;

            changetype(contactType);
        }

        private void setSearVisiBut(bool visible1, bool visible2)
        {
            imbSurName.Visible = visible1;
            imbFirstName.Visible = visible1;
            imbCompany.Visible = visible1;
            imbCountryCode.Visible = visible1;
            imbCity.Visible = visible1;
            imbEmail.Visible = visible1;
            imbContactID.Visible = visible1;
            imbContactStatus.Visible = visible1;

            imbPersonTypeA.Visible = visible1;
            imbCompanyTypeA.Visible = visible2;
            imbCompanyTypeB.Visible = visible1;
            imbPersonTypeB.Visible = visible2;

            ImageButton1.Visible = visible1;

            EmployerNewButton.Visible = visible1;
            
            if(Request.QueryString["ContactID"] == null)
                EmployeeNewButton.Visible = false;
        }

        /// <summary>
        /// Same toggling as ddlVisible but without the changetype call, so the field configuration
        /// stays as it is.
        /// </summary>
        private void VisibleDropDown(bool setting, string contactType)
        {
            ddlSalutationID.Visible = setting;
            ddlSalutationLongID.Visible = setting;
            ddlTitleID.Visible = setting;
            ddlPositionID.Visible = setting;
            ddlJobID.Visible = setting;
            ddlBranchID.Visible = setting;
            ddlEmployeeID.Visible = setting;
            ddlDepartementID.Visible = setting;
            ddlSexID.Visible = setting;
            ddlMaritalStatusID.Visible = setting;
            ddlCountryCode.Visible = setting;
            ddlLanguageID.Visible = setting;
            ddlMailFormatID.Visible = setting;
            ddlContactStatus.Visible = setting;
            ddladrDistrictID.Visible = setting;
            ddladrRegionID.Visible = setting;
            ddladrSupplementID1.Visible = setting;
            ddladrSupplementID2.Visible = setting;
            ddladrSupplementID3.Visible = setting;
            ddladrSupplementID4.Visible = setting;
            ddlInvestorType.Visible = setting;

            imbSurName.Visible = setting;
            imbFirstName.Visible = setting;
            imbCompany.Visible = setting;
            imbCountryCode.Visible = setting;
            imbCity.Visible = setting;
            imbEmail.Visible = setting;
            imbContactID.Visible = setting;
            imbContactStatus.Visible = setting;

            butDelete.Visible = setting;
            butClear.Visible = setting;
            butSave.Visible = setting;
            butNew.Visible = setting;
            butSearch.Visible = setting;
        }
        #endregion

        #region changetype,type
        /// <summary>
        /// Applies the form field configuration for a contact type: visibility and labels per
        /// field, required validators and CSS classes, then the panel item lists. The configuration
        /// number is the type plus one, so type "1" reads set 2 and type "2" reads set 3; a
        /// non-numeric type throws.
        /// </summary>
        private void changetype(string type)
        {
            // On postbacks it only acts when the requested type differs from txbContactType, so a
            // caller that switches type must call it before writing the new type into the box.
            if (!Page.IsPostBack
                || (type != txbContactType.Text))
            {
                Trace.Write("Punkt6.1");
                DSVisibleFields = this.Formfield.VisibleFields(Convert.ToInt32(type) + 1);
                Trace.Write("Punkt6.2");

                // The visible column must convert with Convert.ToBoolean; a null value throws and
                // stops the loop.
                for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++)
                {
                    setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
                }

                Trace.Write("Punkt6.3");
                setObligatoryFields(Convert.ToInt32(type) + 1);
                Trace.Write("Punkt6.4");

                // BindFieldPosition comes last because it reads DSVisibleFields, which was just
                // loaded above.
                BindFieldPosition();
            }
        }

        /// <summary>
        /// Switches the form to a person. changetype runs while the box still holds the old type,
        /// so a real switch reapplies the configuration; then the fields are cleared and the box
        /// set to "1". Clicking while already a person leaves the configuration as it is but still
        /// clears the form.
        /// </summary>
        private void imbType_CA_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            changetype("1");
            clearContent();
            txbContactType.Text = "1";

            setimbButtons(false, true, true, false);
        }

        /// <summary>
        /// Same as imbType_CA_Click for a company: configuration for "2", cleared fields, box set
        /// to "2".
        /// </summary>
        private void imbType_FA_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            changetype("2");
            clearContent();
            txbContactType.Text = "2";

            setimbButtons(true, false, false, true);
        }

        /// <summary>
        /// Sets the four type image buttons, then reapplies ContactDisableCompanySearch so the
        /// company buttons stay hidden when that setting is on.
        /// </summary>
        private void setimbButtons(bool CA, bool CB, bool FA, bool FB)
        {
            imbPersonTypeA.Visible = CA;
            imbPersonTypeB.Visible = CB;
            imbCompanyTypeA.Visible = FA;
            imbCompanyTypeB.Visible = FB;

            CheckCUKeyAndInvisibleImbCompany();
        }

        private void fieldLoad()
        {
            DSVisibleFields = this.Formfield.VisibleFields(2);

            for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++)
            {
                setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
            }
        }

        /// <summary>
        /// For a configured field name it sets the visibility of the control "row" plus name and
        /// the localized text of the literal "lbl" plus name; e.g. City reaches rowCity and
        /// lblCity. If neither exists it looks for a Panel with exactly that name, e.g. a field
        /// named pnlEmployee. Any exception is written to the trace as a warning ending with the
        /// field name.
        /// </summary>
        private void setVisibleFields(string row, bool visible)
        {
            try
            {
                bool isControlFound = false;
                var control = this.FindControl("row" + row) as HtmlControl;
                if (control != null)
                {
                    control.Visible = visible;
                    isControlFound = true;
                }

                var literal = this.FindControl("lbl" + row) as Literal;
                if (literal != null)
                {
                    literal.Text = LocRM.GetString(row);
                    isControlFound = true;
                }

                // The panel lookup only runs for names that matched neither a row nor a label.
                if (!isControlFound)
                {
                    Panel panel = this.FindControl(row) as Panel;

                    if (panel != null)
                    {
                        panel.Visible = visible;
                    }
                }

                // Whenever NewsletterTestPersonSetting is "1" or "2", each call hides the
                // test-recipient row again, whatever the configuration says for it.
                string testContactSetting = Renmenex.ContentUpdate.Utility.GetSettingValue("NewsletterTestPersonSetting");
                if (testContactSetting == "1" || testContactSetting == "2")
                {                    
                    rowTestRecipient.Visible = false;
                }
            }
            catch
            {
                Trace.Warn("Autsch" + row);
            }
        }

        /// <summary>
        /// For each field in the required-field configuration it enables or disables the matching
        /// "rfv" and "rva" validators, gives them the localized field name as message, and sets the
        /// "txb" or "ddl" CSS class with a Val suffix when required. Example: City required gives
        /// rfvCity enabled and txbCity with class TextBoxVal; not required gives TextBox.
        /// </summary>
        private void setObligatoryFields(int contacttype)
        {
            DSObligatoryFields = this.Formfield.ObligatoryFields(contacttype);

            // The email format message is set on every call, independent of the configuration
            // rows.
            rxvEmail.ErrorMessage = LocRM.GetString("email");

            //FieldRequired, Iflter set
            for (int i = 0; i < DSObligatoryFields.Tables[0].Rows.Count; i++)
            {
                var ff = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();

                // The obligatory column must hold a non-null boolean; the cast sits outside the
                // try and throws for any other value.
                var b = (bool)DSObligatoryFields.Tables[0].Rows[i]["obligatory"];
                var v = "";
                
                if (b)
                {
                    v = "Val"; // Val = Validation!
                }
                
                try
                {
                    var rfv = this.FindControl("rfv" + ff) as RequiredFieldValidator;
                    if (rfv != null)
                    {
                        rfv.Enabled = b;
                        rfv.ErrorMessage = LocRM.GetString(ff);
                    }

                    var txb = this.FindControl("txb" + ff) as TextBox;
                    if (txb != null)
                    {
                        txb.CssClass = "TextBox" + v;
                    }

                    var ddl = this.FindControl("ddl" + ff) as DropDownList;
                    if (ddl != null)
                    {
                        ddl.CssClass = "DropDown" + v;
                    }

                    var rva = this.FindControl("rva" + ff) as RangeValidator;
                    if (rva != null)
                    {
                        rva.Enabled = b;
                        rva.ErrorMessage = LocRM.GetString(ff);
                    }
                }
                catch
                {
                    Trace.Warn("ERROR");
                }
            }
        }
        #endregion

        #region add
        /// <summary>
        /// Saves the form, guarding against duplicate emails. With an email entered, the save goes
        /// ahead only when no contact has it, or exactly one has it and that one is the contact
        /// being edited. Example: editing 42 with the email held only by 42 saves; with 57 holding
        /// it too, the save is blocked.
        /// </summary>
        protected void savefields(object sender, System.EventArgs e)
        {
            bool boolNew = false;
            saveFlag = false;

            // An empty email skips the duplicate check entirely.
            if (txbEmail.Text != "")
            {
                DSSearch = this.Contact.SearchByEmail(txbEmail.Text);

                if (DSSearch.Tables[0].Rows.Count != 0)
                {
                    if (DSSearch.Tables[0].Rows.Count == 1 &&
                        addlblContactID.Text != "" && DSSearch.Tables[0].Rows[0]["contact_id"].ToString() == addlblContactID.Text)
                    {
                        saveFlag = true;
                    }
                }
                else
                {
                    saveFlag = true;
                }
            }
            else
            {
                saveFlag = true;
            }

            if (saveFlag)
            {

                string confirm = "0";


                // An existing contact is reloaded first so properties the form does not cover
                // survive the save, and always uses confirm "0", i.e. a redirect back to its own
                // edit page. A new contact reads the AddressSaveChange setting and falls back to
                // "0" when reading it fails.
                if (addlblContactID.Text != "")
                {
                    this.Contact.Load(addlblContactID.Text);
                    confirm = "0";
                }
                else
                {
                    try
                    {
                        confirm = DB.GetScalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = N'AddressSaveChange'").ToString();
                    }
                    catch
                    {
                        confirm = "0";
                    }
                }

                fillContact(true);

                // A ContactID still empty after fillContact marks a new contact; Save is expected
                // to fill it, since the category copy below parses it.
                if (this.Contact.ContactID == "")
                {
                    boolNew = true;
                }

                this.Contact.Save();

                //Copy all default categories
                if (boolNew)
                {
                    // Copies the checked default categories for the new contact's type into it,
                    // one stored procedure call per row with checked set to true. Any error in
                    // this block is ignored and the contact stays saved.
                    try
                    {
                        int intObj = 1;
                        // The object ID is type plus one, so type "1" reads fk_obj_id 2. A box
                        // that is not a number makes TryParse set intObj to 0, so fk_obj_id 1 is
                        // used.
                        Int32.TryParse(txbContactType.Text, out intObj);

                        string sqlSelect = " SELECT     fk_categories_topics_id, checked, visible, fk_obj_id, OrCondition\r\n" +
                                        "                                    FROM         NL_OBJ_CATEGORIES_TOPICS\r\n" +
                                        "                                    WHERE     (fk_obj_id = " + (intObj + 1) + ") AND (checked = 1)";

                        DataSet dsObjCTT = DB.GetDataset(sqlSelect);

                        foreach (DataRow obj in dsObjCTT.Tables[0].Rows)
                        {
                            SqlParameter[] dbParams = new SqlParameter[3];
                            dbParams[0] = new SqlParameter("@fk_categories_topics_id", SqlDbType.Int);
                            dbParams[0].Value = int.Parse(obj["fk_categories_topics_id"].ToString());

                            dbParams[1] = new SqlParameter("@fk_contact_id", SqlDbType.Int);
                            dbParams[1].Value = int.Parse(this.Contact.ContactID);

                            dbParams[2] = new SqlParameter("@checked", SqlDbType.Bit);
                            dbParams[2].Value = true;

                            DB.ExecuteNonQuerySP("NL_SaveContactCategoryTopic", dbParams);
                        }
                    }
                    catch (Exception) { }
                }

                // The saved contact's ID is taken from the first row of a search with the
                // contact's current values; relationID then serves the links below and the
                // redirects of the relation handlers.
                DSSearch = this.Contact.Search();
                relationID = Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]);
                
                // With parentID the saved contact is passed first and the parent second; with
                // childID the child is first and the saved contact second, the same
                // selected-then-current order RelationGrid uses.
                if (parentID != "")
                {
                    this.Contact.CreateRelation(relationID, parentID);
                }

                if (childID != "")
                {
                    this.Contact.CreateRelation(childID, relationID);
                }
                
                //Redirect with messages
                if (relationFlag != "" && relationFlag != null)
                {
                    // A relation handler set relationFlag, so the form is reset with a save
                    // message instead of redirecting; that handler redirects itself afterwards.
                    changetype(this.Contact.ContactTypeID);
                    lblMsgInfo.Text = LocRM.GetString("messageSave");
                    clearContent();
                    
                }
                else
                {
                    // confirm "1" stays on a cleared form and builds editLink to the saved contact
                    // with its HTML-encoded name (surname and first name for persons, company
                    // otherwise). "2" opens the contact categories page, and anything else,
                    // including "0" for every edit, reopens the contact; Response.Redirect ends
                    // the request there.
                    switch (confirm)
                    {
                        case "1": //one address
                            if (this.Contact.ContactTypeID == "1")
                            {
                                editLink = "<a href=\"address.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]) + "\" Class=\"Text\" style=\"COLOR: gray; TEXT-DECORATION: underline\">Edit</a>";
                                editLink = editLink + "  " + HttpUtility.HtmlEncode(Convert.ToString(DSSearch.Tables[0].Rows[0]["surname"])) + " " + HttpUtility.HtmlEncode(Convert.ToString(DSSearch.Tables[0].Rows[0]["firstname"]));
                            }
                            else
                            {
                                editLink = "<a href=\"address.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]) + "\" Class=\"Text\" style=\"COLOR: gray; TEXT-DECORATION: underline\">Edit</a>";
                                editLink = editLink + "  " + HttpUtility.HtmlEncode(Convert.ToString(DSSearch.Tables[0].Rows[0]["company"]));
                            }
                            changetype(this.Contact.ContactTypeID);
                            lblMsgInfo.Text = LocRM.GetString("messageSave");
                            clearContent();

                            break;
                        case "2": //ContactCategories
                            Response.Redirect("ContactCategories.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]));
                            break;
                        default: //all addresses
                            Response.Redirect("address.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]));
                            break;
                    }
                }

            }
            else
            {

                // A blocked save lists the contacts that already hold the email; DSSearch still
                // holds those matches from the check above.
                PeopleGrid.DataKeyNames = new string[] { "contact_id" };
                PeopleGrid.DataSource = DSSearch;
                PeopleGrid.DataBind();

                lblMsgText.Text = LocRM.GetString("messageSave2");
            }
        }
        #endregion

        #region search
        #region button
        /// <summary>
        /// Click handler for the general search; it only calls Search.
        /// </summary>
        protected void search(object sender, System.EventArgs e)
        {
            Search();
        }

        /// <summary>
        /// Runs the general search. A contact ID in the box takes priority and redirects to that
        /// contact or to an empty form. Otherwise the form values go into this.Contact and two
        /// searches run, one for the current type and one for the other; a single hit in one with
        /// none in the other opens that contact directly, anything else fills the grids.
        /// </summary>
        private void Search()
        {
            // Records "button" so the paging handlers rerun this method instead of a field search.
            ViewState.Add("SearchType", "button");
            // If only contactid is filled
            if (txbContactID.Text != "")
            {
                // The ID was already reduced to digits in Page_Load. Only contacts whose status is
                // not 99 count, so a contact deleted through DeleteDeleteButton_Click leads to the
                // empty form.
                DSSearchControl = DB.GetDataset("SELECT COUNT(DISTINCT contact_id) AS counter FROM NL_CONTACT WHERE (contact_id = " + Convert.ToInt32(txbContactID.Text) + ") and fk_contactstatus_id <> 99");
                if (Convert.ToInt32(DSSearchControl.Tables[0].Rows[0]["counter"]) != 0)
                {
                    Response.Redirect("address.aspx?ContactID=" + txbContactID.Text);
                    visibleGrid(false, false, true, true);
                }
                else
                {
                    Response.Redirect("address.aspx");
                }
            }
            else
            {
                // Fills the contact from the form so Search uses the entered values as criteria.
                fillContact(false);

                //Find objects for first, second and both
                DSSearch = this.Contact.Search();
                // The contact is filled again before its type is switched, so the second search
                // starts from the form values once more.
                fillContact(false);

                if (txbContactType.Text == "1")
                {
                    this.Contact.ContactTypeID = "2";
                }
                else
                {
                    this.Contact.ContactTypeID = "1";
                }

                // Searches the opposite type, then restores the type from the box.
                DSSearch2 = this.Contact.Search();
                this.Contact.ContactTypeID = txbContactType.Text;

                //Redirect for easy
                if (DSSearch.Tables[0].Rows.Count == 1
                    && DSSearch2.Tables[0].Rows.Count == 0)
                {
                    Response.Redirect("address.aspx?ContactID=" + DBTools.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]));
                }
                else if (DSSearch.Tables[0].Rows.Count == 0
                    && DSSearch2.Tables[0].Rows.Count == 1)
                {
                    Response.Redirect("address.aspx?ContactID=" + DBTools.ToString(DSSearch2.Tables[0].Rows[0]["contact_id"]));
                }
                else
                {
                    //People first
                    if (txbContactType.Text == "1")
                    {
                        // searchPeople takes people first and companies second, so for a company
                        // form the two result sets are passed in swapped order.
                        searchPeople(DSSearch, DSSearch2);
                    }
                    else
                    {
                        searchPeople(DSSearch2, DSSearch);
                    }
                }
            }
        }
        #endregion

        #region searchField
        /// <summary>
        /// Replaces each apostrophe with a backtick; for searches it also turns each asterisk into
        /// a percent sign, e.g. O'Ne* becomes O`Ne%. fillContact uses the non-search form, so
        /// stored text also carries backticks in place of apostrophes.
        /// </summary>
        private string replace(string value, bool search)
        {
            value = value.Replace("'", "`");

            if (search)
            {
                value = value.Replace("*", "%");
            }

            return value;
        }

        /// <summary>
        /// Maps the clicked search button to a column and a value from its field, runs a field
        /// search for the current type and a full search for the other, then redirects on a single
        /// hit or fills the grids, as Search does. The opposite-type search relies on this.Contact
        /// having been filled from the form first, which imgSearch and the paging handlers do.
        /// </summary>
        private void SearchByField(string buttonid)
        {
            string value = "";
            searchField = "";

            switch (buttonid)
            {
                case "imbSurName":
                    searchField = "surname";
                    value = replace(txbSurName.Text, true);
                    break;
                case "imbFirstName":
                    searchField = "firstname";
                    value = replace(txbFirstName.Text, true);
                    break;
                case "imbAddress1":
                    searchField = "address_1";
                    value = replace(txbAddress1.Text, true);
                    break;
                case "imbCompany":
                    searchField = "company";
                    value = replace(txbCompany.Text, true);
                    break;
                case "imbCity":    //city
                    searchField = "city";
                    value = replace(txbCity.Text, true);
                    break;
                case "imbEmail":    //email
                    searchField = "email";
                    // Besides the wildcard conversion, each underscore in the email is written as
                    // [_].
                    value = replace(txbEmail.Text, true).Replace("_", "[_]");
                    break;
                // Status and country searches take the selected value directly, without replace.
                case "imbContactStatus":
                    searchField = "fk_contactstatus_id";
                    value = ddlContactStatus.SelectedItem.Value;
                    break;
                case "imbCountryCode":
                    searchField = "countrycode";
                    value = ddlCountryCode.SelectedItem.Value;
                    break;
                // Phone searches compare column and input with spaces and plus signs removed; e.g.
                // +41 44 123 becomes 4144123 and matches a stored 41 44 123. Apostrophes in the
                // input become spaces.
                case "imbPhone":
                    searchField = "REPLACE(REPLACE(phone,' ',''),'+','')";
                    value = txbPhone.Text.Replace("+", "").Replace(" ", "").Replace("'", " ");
                    break;
                case "imbPhoneCompany":
                    searchField = "REPLACE(REPLACE(phone_company,' ',''),'+','')";
                    value = txbPhoneCompany.Text.Replace("+", "").Replace(" ", "").Replace("'", " ");
                    break;
                case "imbPhone3":
                    searchField = "REPLACE(REPLACE(phone3,' ',''),'+','')";
                    value = txbadrPhone3.Text.Replace("+", "").Replace(" ", "").Replace("'", " ");
                    break;
                case "imbPhone4":
                    searchField = "REPLACE(REPLACE(phone4,' ',''),'+','')";
                    value = txbadrPhone4.Text.Replace("+", "").Replace(" ", "").Replace("'", " ");
                    break;
                case "imbPhone5":
                // The button named imbPhone2 belongs to the fifth phone row and searches phone5.
                case "imbPhone2":
                    searchField = "REPLACE(REPLACE(phone5,' ',''),'+','')";
                    value = txbadrPhone5.Text.Replace("+", "").Replace(" ", "").Replace("'", " ");
                    break;
                case "imbMobile":
                    searchField = "REPLACE(REPLACE(mobile,' ',''),'+','')";
                    value = txbMobile.Text.Replace("+", "").Replace(" ", "").Replace("'", " ");
                    break;
                case "imbWeb":
                    searchField = "web";
                    value = replace(txbWeb.Text, true);
                    break;
                case "imbWeb2":
                    searchField = "web2";
                    value = replace(txbadrWeb2.Text, true);
                    break;
                case "imgSupplement1":
                    searchField = "supplement1";
                    value = replace(txbadrSupplement1.Text, true);
                    break;
                case "imgSupplement2":
                    searchField = "supplement2";
                    value = replace(txbadrSupplement2.Text, true);
                    break;
                case "imgSupplement3":
                    searchField = "supplement3";
                    value = replace(txbadrSupplement3.Text, true);
                    break;
                case "imgSupplement4":
                    searchField = "supplement4";
                    value = replace(txbadrSupplement4.Text, true);
                    break;
                case "imgSupplement5":
                    searchField = "supplement5";
                    value = replace(txbadrSupplement5.Text, true);
                    break;
                case "imbContactUsername":
                    searchField = "username";
                    value = replace(txbUsername.Text, true);
                    break;
                // Unmatched button IDs fall back to the first non-empty field: surname, then first
                // name for persons; company, city, address, email, supplement 1, then supplement 2
                // for companies.
                default:
                    if (txbContactType.Text == "1")
                    {
                        if (txbSurName.Text != "")
                        {
                            searchField = "surname";
                            value = replace(txbSurName.Text, true);
                        }
                        else if (txbFirstName.Text != "")
                        {
                            searchField = "firstname";
                            value = replace(txbFirstName.Text, true);
                        }
                    }
                    else if (txbContactType.Text == "2")
                    {
                        if (txbCompany.Text != "")
                        {
                            searchField = "company";
                            value = replace(txbCompany.Text, true);
                        }
                        else if (txbCity.Text != "")
                        {
                            searchField = "city";
                            value = replace(txbCity.Text, true);
                        }
                        else if (txbAddress1.Text != "")
                        {
                            searchField = "address_1";
                            value = replace(txbAddress1.Text, true);
                        }
                        else if (txbEmail.Text != "")
                        {
                            searchField = "email";
                            value = replace(txbEmail.Text, true);
                        }
                        else if (txbadrSupplement1.Text != "")
                        {
                            searchField = "supplement1";
                            value = replace(txbadrSupplement1.Text, true);
                        }
                        else if (txbadrSupplement2.Text != "")
                        {
                            searchField = "supplement2";
                            value = replace(txbadrSupplement2.Text, true);
                        }
                    }
                    break;
            }

            // An empty value runs no search and sets no message, so the page simply shows the form
            // again.
            if (value != "")
            {
                DSSearch = this.Contact.SearchField(searchField, value);

                if (txbContactType.Text == "1")
                {
                    this.Contact.ContactTypeID = "2";
                }
                else
                {
                    this.Contact.ContactTypeID = "1";
                }

                DSSearch2 = this.Contact.Search();
                this.Contact.ContactTypeID = txbContactType.Text;

                //Redirect for easy
                if (DSSearch.Tables[0].Rows.Count == 1
                    && DSSearch2.Tables[0].Rows.Count == 0)
                {
                    // Column 0 of the single hit is used as the contact ID.
                    Response.Redirect("address.aspx?ContactID=" + DSSearch.Tables[0].Rows[0][0].ToString());
                }
                else if (DSSearch.Tables[0].Rows.Count == 0
                    && DSSearch2.Tables[0].Rows.Count == 1)
                {
                    Response.Redirect("address.aspx?ContactID=" + DSSearch2.Tables[0].Rows[0][0].ToString());
                }
                else
                {
                    //People first
                    if (txbContactType.Text == "1")
                    {
                        searchPeople(DSSearch, DSSearch2);
                    }
                    else
                    {
                        searchPeople(DSSearch2, DSSearch);
                    }
                }
            }
        }

        /// <summary>
        /// Shared click handler of every field search button. The contact ID button runs the
        /// general search, but when ContactDisableCompanySearch is on only for IDs of type "1"
        /// contacts; every other button goes to SearchByField.
        /// </summary>
        private void imgSearch(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            fillContact(false);
            ImageButton imb = (ImageButton)sender;

            // Remembers the button ID so the paging handlers can repeat the same field search.
            ViewState.Add("SearchType", imb.ID);

            // The email format validator is turned off for the rest of this request.
            rxvEmail.Enabled = false;

            if (!imb.ID.Equals("imbContactID"))
            {
                SearchByField(imb.ID);
            }
            else
            {
                Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact(txbContactID.Text);

                if (!Renmenex.ContentUpdate.UtilCommon.IsSettingTrue("ContactDisableCompanySearch") || contact.ContactTypeID == "1")
                {
                    search(sender, e);
                }
            }
        }
        #endregion

        #region Search-Panel
        /// <summary>
        /// Binds the result grids first, then sets the count message.
        /// </summary>
        private void searchPeople(DataSet DSPeople, DataSet DSCompany)
        {
            changeGrid(DSPeople, DSCompany);
            searchMessage(DSPeople, DSCompany);
        }

        /// <summary>
        /// Shows lblMsgInfo and hides lblMsgText. With any hits the search panel opens with a
        /// count; when ContactDisableCompanySearch is on the company hits are left out, since that
        /// grid stays hidden. Example: 3 people and 2 companies show 5, or 3 with the setting on.
        /// No hits clear the form and show the not-found message.
        /// </summary>
        private void searchMessage(DataSet DSSearch, DataSet DSSearch2)
        {
            visibleLabel(true, false);

            if (DSSearch.Tables[0].Rows.Count + DSSearch2.Tables[0].Rows.Count != 0)
            {
                SearchPanelVisible(true);

                int totalRows = DSSearch.Tables[0].Rows.Count + DSSearch2.Tables[0].Rows.Count;

                if (Renmenex.ContentUpdate.UtilCommon.IsSettingTrue("ContactDisableCompanySearch"))
                {
                    totalRows -= DSSearch2.Tables[0].Rows.Count;
                }

                lblMsgInfo.Text = totalRows + " " + LocRM.GetString("messageSearch");
            }
            else
            {
                clearContent();
                lblMsgInfo.Text = LocRM.GetString("messageSearchID");
            }
        }

        /// <summary>
        /// Binds the people grid when it has rows and the company grid when it has rows and company
        /// search is enabled, both keyed by contact_id; an empty result leaves its grid hidden.
        /// </summary>
        private void changeGrid(DataSet DSSearch, DataSet DSSearch2)
        {
            bool visibleEmployee = false;
            bool visibleCompany = false;

            if (DSSearch.Tables[0].Rows.Count > 0)
            {
                visibleEmployee = true;
                PeopleGrid.DataKeyNames = new string[] { "contact_id" };
                PeopleGrid.DataSource = DSSearch;
                PeopleGrid.DataBind();
            }
            if (!Renmenex.ContentUpdate.UtilCommon.IsSettingTrue("ContactDisableCompanySearch"))
            {
                if (DSSearch2.Tables[0].Rows.Count > 0)
                {
                    visibleCompany = true;
                    CompaniesGrid.DataKeyNames = new string[] { "contact_id" };
                    CompaniesGrid.DataSource = DSSearch2;
                    CompaniesGrid.DataBind();
                }
            }
            visibleGrid(visibleEmployee, visibleCompany, true, true);
        }

        /// <summary>
        /// Loads a contact by ID, fills the form and binds the grid for its type: the employee grid
        /// unless the type is "1", the employer grid for persons.
        /// </summary>
        private void LoadContact(String contactID)
        {
            this.Contact.Load(contactID);

            fillContactFields();
            
            if (this.Contact.ContactTypeID != "1")
            {
                BoundEmployeeGrid();
            }
            else
            {
                BoundEmployerGrid();
            }

            lblMsgInfo.Text = "";
        }
        #endregion

        /// <summary>
        /// Shows or hides the two message labels independently.
        /// </summary>
        private void visibleLabel(bool messageTopRed, bool messageTopBlack)
        {
            lblMsgInfo.Visible = messageTopRed;
            lblMsgText.Visible = messageTopBlack;
        }

        /// <summary>
        /// Opening the panel hides the dropdowns and buttons through ddlVisible; closing shows them
        /// again and clears the info message.
        /// </summary>
        private void SearchPanelVisible(bool visible)
        {
            SearchPanel.Visible = visible;
            
            if (!visible)
            {
                ddlVisible(true, this.Contact.ContactTypeID);
                lblMsgInfo.Text = "";
            }
            else
            {
                ddlVisible(false, this.Contact.ContactTypeID);
            }
        }

        /// <summary>
        /// Closes the search panel, reapplies the field configuration for the current type and
        /// empties the form; it is wired to the cancel button.
        /// </summary>
        private void SearchPanelClear(object sender, System.EventArgs e)
        {
            SearchPanelVisible(false);
            changetype(txbContactType.Text);
            clearContent();
        }

        /// <summary>
        /// Opens an empty form that keeps the current contact type through the ct query value.
        /// </summary>
        private void butNew_Click(object sender, System.EventArgs e)
        {
            Response.Redirect("address.aspx?ct=" + txbContactType.Text);
        }

        /// <summary>
        /// Same as SearchPanelClear, for the search panel's close image.
        /// </summary>
        private void pnlImgSearchClear(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            SearchPanelVisible(false);
            changetype(txbContactType.Text);
            clearContent();
        }

        #endregion

        #region switchImageButtons
        /// <summary>
        /// Updates the helper links and script values from the current field contents: the
        /// copy-address link for a contact from the query string, web and mail links when those
        /// boxes are filled, and the literals read by client script.
        /// </summary>
        private void switchImageButtons()
        {
            if (ContactID != "")
            {
                CopyAddressButton.Visible = true;
                CopyAddressImage.AlternateText = "in Zwischenablage kopieren";
                CopyAddressButton.NavigateUrl = "javascript:CopyAddressToClipBoard();";
            }
            else
            {
                CopyAddressButton.Visible = false;
            }

            if (txbWeb.Text != "")
            {
                WebButton.Visible = true;
                WebImage.AlternateText = txbWeb.Text;

                if (txbWeb.Text.StartsWith("http"))
                {
                    WebButton.NavigateUrl = txbWeb.Text;
                } else
                {
                    WebButton.NavigateUrl = "http://" + txbWeb.Text;
                }
                WebButton.Target = "_blank";
            }
            else
            {
                WebButton.Visible = false;
            }

            if (txbEmail.Text != "")
            {
                MailButton.Visible = true;
                MailImage.AlternateText = txbEmail.Text;
                MailButton.NavigateUrl = "mailto:" + txbEmail.Text;
            }
            else
            {
                MailButton.Visible = false;
            }

            if (ddlSalutationID.Visible == true)
            {
                string tempSalutation = "document.getElementById(\"" + ddlSalutationID.ClientID + "\").options[document.getElementById('" + ddlSalutationID.ClientID + "').selectedIndex].text;";

                // Looks up the salutation text for the contact's salutation and language and
                // writes it as a quoted script string; without a matching row the literal keeps
                // its earlier text. An empty or non-numeric LanguageID makes Convert.ToInt32
                // throw.
                SqlDataReader dr = SqlHelper.ExecuteReader(DB.Connection, CommandType.Text, "Select salutation as text From NL_Salutation WHERE salutation_id=@salutationId AND (fk_language_id = @languageId)",
                    new SqlParameter("@salutationId", (object)this.Contact.SalutationID ?? DBNull.Value),
                    new SqlParameter("@languageId", (object)Convert.ToInt32(this.Contact.LanguageID)));
                if (dr.Read())
                {
                    SalutationScriptLiteral.Text = "\"" + dr["text"].ToString() + "\"";
                }

                dr.Close();
            }
            else
                SalutationScriptLiteral.Text = "\"\"";

            // Each literal holds either a script expression that reads the visible field's value
            // in the browser by client ID, or an empty string literal when the field is hidden.
            if (txbSurName.Visible == true)
                SurNameScriptLiteral.Text = "document.getElementById(\"" + txbSurName.ClientID + "\").value;";
            else
                SurNameScriptLiteral.Text = "\"\"";

            if (txbFirstName.Visible == true)
                FirstNameScriptLiteral.Text = "document.getElementById(\"" + txbFirstName.ClientID + "\").value;";
            else
                FirstNameScriptLiteral.Text = "\"\"";

            if (txbCompany.Visible == true)
                CompanyScriptLiteral.Text = "document.getElementById(\"" + txbCompany.ClientID + "\").value;";
            else
                CompanyScriptLiteral.Text = "\"\";";

            if (txbAddress1.Visible == true)
                Address1ScriptLiteral.Text = "document.getElementById(\"" + txbAddress1.ClientID + "\").value;";
            else
                Address1ScriptLiteral.Text = "\"\";";

            if (txbAddress2.Visible == true)
                Address2ScriptLiteral.Text = "document.getElementById(\"" + txbAddress2.ClientID + "\").value;";
            else
                Address2ScriptLiteral.Text = "\"\";";

            if (txbPostalCode.Visible == true)
                PLZScriptLiteral.Text = "document.getElementById(\"" + txbPostalCode.ClientID + "\").value;";
            else
                PLZScriptLiteral.Text = "\"\";";

            if (txbCity.Visible == true)
                CityScriptLiteral.Text = "document.getElementById(\"" + txbCity.ClientID + "\").value;";
            else
                CityScriptLiteral.Text = "\"\";";
        }
        #endregion

        #region SearchControl
        /// <summary>
        /// Closes the search panel, shows the dropdowns and buttons again, resets both grids to
        /// page 0 and reruns InitSecurity, so the action buttons return to what the permissions
        /// allow.
        /// </summary>
        protected void SearchCancelButton_Click(object sender, System.EventArgs e)
        {
            this.SearchPanel.Visible = false;
            VisibleDropDown(true, this.Contact.ContactTypeID);

            PeopleGrid.PageIndex = 0;
            CompaniesGrid.PageIndex = 0;

            InitSecurity();
        }
        #endregion

        #region PeopleGrid
        //-----------
        //Your People
        private void BoundPeopleGrid()
        {

        }

        /// <summary>
        /// The username column (index 1) is shown only after a username field search, which also
        /// hides the company grid and its label.
        /// </summary>
        protected void PeopleGrid_PreRender(object sender, EventArgs e)
        {
            if (searchField == "username")
            {
                PeopleGrid.Columns[1].Visible = true;
                CompaniesGrid.Visible = false;
                CompanyLabel.Visible = false;
            }
            else
            {
                PeopleGrid.Columns[1].Visible = false;
            }
        }

        /// <summary>
        /// Repeats the last search for the new page index, so the grid is rebound with fresh
        /// results.
        /// </summary>
        protected void PeopleGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            this.PeopleGrid.PageIndex = e.NewPageIndex;

            // "button" reruns Search; a button ID refills the contact and reruns SearchByField for
            // it. View state must already hold SearchType, which every search sets.
            if (ViewState["SearchType"].ToString() != "button")
            {
                fillContact(false);
                SearchByField(ViewState["SearchType"].ToString());
            }
            else
            {
                Search();
            }
        }
        #endregion

        #region CompaniesGrid
        //-----------
        //Companies
        private void BoundCompaniesGrid()
        {
        }

        /// <summary>
        /// Makes each data row clickable: the click posts the grid's Select command with the row
        /// index, which raises SelectedIndexChanging.
        /// </summary>
        protected void CompaniesGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            int rowIndex = e.Row.RowIndex;

            // Header and footer rows have DataItemIndex -1 and get no click script.
            if (e.Row.DataItemIndex > -1)
            {
                e.Row.Attributes["onclick"] = Page.ClientScript.GetPostBackClientHyperlink(this.CompaniesGrid, "Select$" + e.Row.RowIndex.ToString());
            }
        }

        /// <summary>
        /// Opens the selected company, taking the contact ID from the text of the row's first cell.
        /// </summary>
        protected void CompaniesGrid_SelectedIndexChanging(object sender, GridViewSelectEventArgs e)
        {
            DataControlFieldCell controlCell = (DataControlFieldCell)CompaniesGrid.Rows[e.NewSelectedIndex].Controls[0];

            Response.Redirect("address.aspx?ContactID=" + controlCell.Text);
        }

        /// <summary>
        /// Paging for the company grid, repeating the search the same way as
        /// PeopleGrid_PageIndexChanging.
        /// </summary>
        protected void CompaniesGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            this.CompaniesGrid.PageIndex = e.NewPageIndex;

            if (ViewState["SearchType"].ToString() != "button")
            {
                fillContact(false);
                SearchByField(ViewState["SearchType"].ToString());
            }
            else
            {
                Search();
            }
        }
        #endregion

        #region EmployeeControl
        /// <summary>
        /// With childID in the query the grid shows just that contact, the one a new company is
        /// being created for. Otherwise it lists the current contact's employees, and
        /// Contact.ContactID must then be numeric for int.Parse.
        /// </summary>
        private void BoundEmployeeGrid()
        {
            if (Request.QueryString["childID"] != null)
            {
                var child = new Renmenex.Contact.Contact(Request.QueryString["ChildID"]);
                var employeeList = new Employees();
                employeeList.Add(child);

                EmployeeGrid.DataSource = employeeList;
            }
            else
            {
                var employees = new Employees();
                // The condition string keeps only contacts with a status below 99, so soft-deleted
                // contacts do not appear.
                employees.Load(int.Parse(Contact.ContactID), 1, "", "fk_contactstatus_id < 99");

                EmployeeGrid.DataSource = employees;
            }

            EmployeeGrid.DataKeyNames = new string[] { "ContactID" };
            EmployeeGrid.DataBind();
        }

        /// <summary>
        /// The new-subcompany button is shown only with parentid in the query, where the parent is
        /// set as EmployeeGrid's source. With childid nothing is bound; otherwise the current
        /// contact's related contacts are loaded with 2, status below 99, into SubcompanyGrid.
        /// </summary>
        private void BoundSubcompanyGrid()
        {
            SubcompanyNewButton.Visible = false;

            if (Request.QueryString["parentid"] != null)
            {
                var parent = new Renmenex.Contact.Contact(Request.QueryString["parentid"]);
                
                var subcompanylist = new Employees();
                subcompanylist.Add(parent);

                EmployeeGrid.DataSource = subcompanylist;
                SubcompanyNewButton.Visible = true;
            }
            else if (Request.QueryString["childid"] != null)
            {
                return;
            }
            else
            {
                var subcompany = new Employees();
                subcompany.Load(int.Parse(this.Contact.ContactID), 2, "", "fk_contactstatus_id < 99");

                SubcompanyGrid.DataSource = subcompany;
            }

            SubcompanyGrid.DataKeyNames = new string[] { "ContactID" };
            SubcompanyGrid.DataBind();
        }

        /// <summary>
        /// With parentid the parent fills ParentCompanyGrid and the new-subcompany button is shown;
        /// with childid nothing is bound; otherwise the current contact's employers are loaded with
        /// 2, status below 99.
        /// </summary>
        private void BoundParentcompanyGrid()
        {
            SubcompanyNewButton.Visible = false;

            if (Request.QueryString["parentid"] != null)
            {
                var parent = new Renmenex.Contact.Contact(Request.QueryString["parentid"]);

                var employeelist = new Employers();
                employeelist.Add(parent);
                
                ParentCompanyGrid.DataSource = employeelist;
                SubcompanyNewButton.Visible = true;
            }
            else if (Request.QueryString["childid"] != null)
            {
                return;
            }
            else
            {
                var employee = new Employers();
                employee.Load(int.Parse(this.Contact.ContactID), 2, "", "fk_contactstatus_id < 99");

                ParentCompanyGrid.DataSource = employee;
            }

            ParentCompanyGrid.DataKeyNames = new string[] { "ContactID" };
            ParentCompanyGrid.DataBind();
        }

        /// <summary>
        /// For each data row builds clipboard text from the current contact's company, the
        /// employee's salutation, title and name, the contact's first address line and postal code
        /// with city, joined by the two characters #n. It reads the grid's DataSource as Employees
        /// by row index, so it only works while the grid is bound in the same request after
        /// BoundEmployeeGrid. The name shown in cell 1 is HTML-encoded.
        /// </summary>
        protected void EmployeeGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            int rowIndex = e.Row.RowIndex;

            if (e.Row.DataItemIndex > -1)
            {
                Employees employees = (Employees)EmployeeGrid.DataSource;
                System.Web.UI.WebControls.Image imgRelation = (System.Web.UI.WebControls.Image)e.Row.Cells[2].FindControl("CopyRelationImage");

                string tempEmployee = ((Employees)EmployeeGrid.DataSource)[rowIndex].Salutation + " " + employees[rowIndex].Title + " " + employees[rowIndex].FirstName + " " + employees[rowIndex].SurName;

                string text = Contact.Company;
                text = text + "#n" + tempEmployee;
                text = text + "#n" + Contact.Address1;
                text = text + "#n" + Contact.PostalCode + " " + Contact.City;

                imgRelation.AlternateText = CopyToClipBoard;
                // Apostrophes become ;apos; so the single-quoted argument of CopyToClipboard is
                // not cut short.
                text = text.Replace("'", ";apos;");
                imgRelation.Attributes.Add("onclick", "javascript:CopyToClipboard('" + text + "');");

                e.Row.Cells[1].Text = HttpUtility.HtmlEncode(tempEmployee);
            }
        }

        /// <summary>
        /// Opens the selected employee through the ContactID data key.
        /// </summary>
        protected void EmployeeGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            Response.Redirect("address.aspx?ContactID=" + EmployeeGrid.SelectedValue);
        }

        /// <summary>
        /// Saves the current contact with relationFlag set, so savefields resets the form instead
        /// of redirecting, then opens a new form with parentID set to the saved ID. Page_Load turns
        /// that into a new person with the saved contact in the employer grid.
        /// </summary>
        protected void EmployeeNewButton_Click(object sender, EventArgs e)
        {
            relationFlag = this.txbContactType.Text;
            savefields(sender, e);
            Response.Redirect("address.aspx?parentID=" + this.relationID);
        }
        #endregion

        #region CompanyControl
        /// <summary>
        /// With ParentID in the query the grid shows that contact, the employer of a new person;
        /// otherwise it shows the loaded contact's employers.
        /// </summary>
        private void BoundEmployerGrid()
        {
            if (Request.QueryString["ParentID"] != null)
            {
                var parent = new Renmenex.Contact.Contact(Request.QueryString["ParentID"]);
                var employers = new Employers();
                employers.Add(parent);

                EmployerGrid.DataSource = employers;
            }
            else
            {
                EmployerGrid.DataSource = Contact.Employers;
            }
            
            EmployerGrid.DataKeyNames = new string[] { "ContactID" };
            EmployerGrid.DataBind();
        }

        protected void EmployerGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            Response.Redirect("address.aspx?ContactID=" + EmployerGrid.SelectedValue);
        }

        /// <summary>
        /// Same as EmployeeNewButton_Click with childID, which Page_Load turns into a new company
        /// with the saved contact in the employee grid.
        /// </summary>
        protected void EmployerNewButton_Click(object sender, EventArgs e)
        {
            relationFlag = this.txbContactType.Text;
            savefields(sender, e);
            Response.Redirect("address.aspx?childID=" + this.relationID);
        }
        #endregion

        #region RelationControl
        /// <summary>
        /// Opens the relation search overlay and hides the dropdowns and buttons behind it.
        /// </summary>
        protected void RelationButton_Click(object sender, EventArgs e)
        {
            VisibleDropDown(false, this.Contact.ContactTypeID);
            RelationPanel.Visible = true;
        }
        /// <summary>
        /// Searches candidate contacts by ID, surname, first name and email and lists them keyed by
        /// ContactID.
        /// </summary>
        protected void RelationSearchButton_Click(object sender, EventArgs e)
        {
            RelationPanel.Visible = true;
            RelationGrid.Visible = true;
            var contacts = new Contacts();

            if (RelationContactIDTextBox.Text != "")
            {
                // A filled ID box must hold digits, or Convert.ToInt32 throws.
                contacts.ContactID = Convert.ToInt32(RelationContactIDTextBox.Text);
            }

            contacts.Name = RelationSurNameTextBox.Text;
            contacts.FirstName = RelationFirstNameTextBox.Text;
            contacts.Email = RelationEmailTextBox.Text;
            
            if (Request.QueryString["ContactID"] != null)
            {
                // With a ContactID in the query the current contact is passed as ParentContactID
                // to the candidate search.
                contacts.ParentContactID = int.Parse(Request.QueryString["ContactID"]);
            }
            contacts.SearchForNewRelation();

            RelationGrid.DataKeyNames = new string[] { "ContactID" };
            RelationGrid.DataSource = contacts;
            RelationGrid.DataBind();
        }
        /// <summary>
        /// Links the chosen contact, passed first, to the current contact, passed second, and
        /// reloads the current contact; the true argument ends the request.
        /// </summary>
        protected void RelationGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            string _currentContactId = addlblContactID.Text;
            Contact.CreateRelation(RelationGrid.SelectedValue.ToString(), _currentContactId);
            Response.Redirect("address.aspx?ContactID=" + addlblContactID.Text, true);
        }
        /// <summary>
        /// Empties the relation search, closes the overlay and shows the dropdowns and buttons
        /// again.
        /// </summary>
        protected void RelationCancelButton_Click(object sender, EventArgs e)
        {
            RelationCancelClear();
            VisibleDropDown(true, this.Contact.ContactTypeID);
        }
        private void RelationCancelClear()
        {
            RelationContactIDTextBox.Text = "";
            RelationSurNameTextBox.Text = "";
            RelationFirstNameTextBox.Text = "";
            RelationEmailTextBox.Text = "";

            RelationGrid.Visible = false;
            RelationPanel.Visible = false;
        }
        #endregion

        #region RemoveControl
        /// <summary>
        /// Opens the removal overlay listing the employees of the contact from the query string,
        /// reloaded so the list reflects the stored relations, and hides the dropdowns.
        /// </summary>
        protected void RemoveButton_Click(object sender, EventArgs e)
        {
            this.RemovePanel.Visible = true;
            Contact.Load(Request.QueryString["ContactID"]);
            RemoveGrid.DataSource = Contact.Employees;
            RemoveGrid.DataKeyNames = new string[] { "ContactID" };
            RemoveGrid.DataBind();
            ddlVisible(false, this.Contact.ContactTypeID);
        }
        /// <summary>
        /// Closes the removal overlay, shows the dropdowns and buttons and reapplies the field
        /// configuration.
        /// </summary>
        protected void RemoveCancelButton_Click(object sender, EventArgs e)
        {
            this.RemovePanel.Visible = false;
            VisibleDropDown(true, this.Contact.ContactTypeID);
            changetype(this.Contact.ContactTypeID);
        }
        /// <summary>
        /// Removes the relation between the row's contact, from its ContactID data key, and the
        /// current contact, then reloads the current contact.
        /// </summary>
        protected void RemoveGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
        {
            Contact.DeleteRelation(RemoveGrid.DataKeys[e.RowIndex].Values[0].ToString(), addlblContactID.Text);
            Response.Redirect("address.aspx?ContactID=" + addlblContactID.Text);
        }
        #endregion

        #region DeleteControl
        /// <summary>
        /// Opens the delete confirmation only for a loaded contact, i.e. when the ID label is
        /// filled.
        /// </summary>
        protected void Delete_Click(object sender, EventArgs e)
        {
            if (addlblContactID.Text != "")
            {
                DeletePanel.Visible = true;
                fillContact(false);
                VisibleDropDown(false, this.Contact.ContactTypeID);
            }
        }

        /// <summary>
        /// Loads the contact by the ID box, refills it from the form and stores it with Update,
        /// then clears the form and opens an empty one.
        /// </summary>
        protected void DeleteDeleteButton_Click(object sender, EventArgs e)
        {
            DeletePanel.Visible = false;

            this.Contact.Load(txbContactID.Text);
            fillContact(false);
            VisibleDropDown(true, this.Contact.ContactTypeID);

            // Deletion only sets status 99, so the record stays; the ID search skips status 99 and
            // the relation grids list only statuses below 99.
            this.Contact.ContactStatus = "99";
            this.Contact.Update();
            clearContent();

            lblMsgText.Visible = true;
            lblMsgInfo.Visible = false;
            lblMsgText.Text = LocRM.GetString("messageDelete");
            Response.Redirect("address.aspx");
        }

        /// <summary>
        /// Closes the confirmation and shows the dropdowns and buttons again without deleting.
        /// </summary>
        protected void DeleteCancelButton_Click(object sender, EventArgs e)
        {
            fillContact(false);
            DeletePanel.Visible = false;
            VisibleDropDown(true, this.Contact.ContactTypeID);
        }
        #endregion

        #region OnInit, InitializeComponent
        /// <summary>
        /// Wires the event handlers before the base initialization; they must be attached before
        /// postback events are raised later in the page life cycle.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        /// Both person type buttons share imbType_CA_Click and both company buttons share
        /// imbType_FA_Click. The cancel button runs SearchPanelClear, and SearchButton and every
        /// field search button go to imgSearch, which tells them apart by ID.
        /// </summary>
        private void InitializeComponent()
        {
            this.SearchButton.Click += new ImageClickEventHandler(imgSearch);
            this.imbPersonTypeA.Click += new ImageClickEventHandler(imbType_CA_Click);
            this.imbPersonTypeB.Click += new ImageClickEventHandler(imbType_CA_Click);
            this.imbCompanyTypeB.Click += new ImageClickEventHandler(imbType_FA_Click);
            this.imbCompanyTypeA.Click += new ImageClickEventHandler(imbType_FA_Click);
            this.butNew.Click += new EventHandler(butNew_Click);
            this.butClear.Click += new EventHandler(SearchPanelClear);
            this.SearchCloseImageButton.Click += new ImageClickEventHandler(pnlImgSearchClear);

            this.imbSurName.Click += new ImageClickEventHandler(imgSearch);
            this.imbFirstName.Click += new ImageClickEventHandler(imgSearch);
            this.imbContactUsername.Click += new ImageClickEventHandler(imgSearch);
            this.imbCompany.Click += new ImageClickEventHandler(imgSearch);
            this.imbCountryCode.Click += new ImageClickEventHandler(imgSearch);
            this.imbAddress1.Click += new ImageClickEventHandler(imgSearch);
            this.imbCity.Click += new ImageClickEventHandler(imgSearch);
            this.imbEmail.Click += new ImageClickEventHandler(imgSearch);
            this.imbContactID.Click += new ImageClickEventHandler(imgSearch);
            this.imbContactStatus.Click += new ImageClickEventHandler(imgSearch);

            this.imgSupplement1.Click += new ImageClickEventHandler(imgSearch);
            this.imgSupplement2.Click += new ImageClickEventHandler(imgSearch);
            this.imgSupplement3.Click += new ImageClickEventHandler(imgSearch);
            this.imgSupplement4.Click += new ImageClickEventHandler(imgSearch);
            this.imgSupplement5.Click += new ImageClickEventHandler(imgSearch);

            this.imbPhone.Click += new ImageClickEventHandler(imgSearch);
            this.imbMobile.Click += new ImageClickEventHandler(imgSearch);
            this.imbWeb.Click += new ImageClickEventHandler(imgSearch);
            this.imbPhoneCompany.Click += new ImageClickEventHandler(imgSearch);
            this.imbPhone3.Click += new ImageClickEventHandler(imgSearch);
            this.imbPhone4.Click += new ImageClickEventHandler(imgSearch);
            this.imbPhone2.Click += new ImageClickEventHandler(imgSearch);
            this.imbWeb2.Click += new ImageClickEventHandler(imgSearch);
        }
        #endregion

        #region ParentCompanyGrid

        protected void SubcompanyGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            Response.Redirect("address.aspx?ContactID=" + SubcompanyGrid.SelectedValue);
        }

        /// <summary>
        /// Saves the current contact and opens a new subcompany form with parentID and type=2.
        /// relationFlag is not set here, so this redirect is reached only when savefields did not
        /// redirect itself, i.e. when confirm is "1" or the save was blocked by a duplicate email.
        /// </summary>
        protected void SubcompanyNewButton_Click(object sender, EventArgs e)
        {
            savefields(sender, e);
            Response.Redirect("address.aspx?parentID=" + this.relationID + "&type=2");
        }

        protected void ParentCompanyGrid_SelectedIndexChanged(object sender, EventArgs e)
        {
            Response.Redirect("address.aspx?ContactID=" + ParentCompanyGrid.SelectedValue);
        }

        /// <summary>
        /// Removes the relation between the row's contact and the contact in the ID box, then
        /// reloads that contact.
        /// </summary>
        protected void SubcompanyGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
        {
            Contact.DeleteRelation(SubcompanyGrid.DataKeys[e.RowIndex].Value.ToString(), txbContactID.Text);
            Response.Redirect("address.aspx?ContactID=" + txbContactID.Text);
        }
        #endregion
        
        #region Utility
        
        /// <summary>
        /// Selects the first item whose trimmed value equals value, ignoring case, e.g. " 12 " in
        /// the list matches "12"; the argument itself is not trimmed. Null or empty clears the
        /// selection, and no match leaves the earlier selection in place.
        /// </summary>
        private void SetSelectedValue(DropDownList dropdown, string value)
        {
            if (dropdown == null || dropdown.Items == null) return;

            if (string.IsNullOrEmpty(value))
            {
                dropdown.SelectedIndex = -1;
            }
            else
            {
                foreach (ListItem li in dropdown.Items)
                {
                    if (li.Value.Trim().Equals(value, StringComparison.OrdinalIgnoreCase))
                    {
                        dropdown.SelectedIndex = -1;
                        li.Selected = true;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Like SetSelectedValue, but clears the selection first and reports whether an item
        /// matched, so after a miss nothing is selected. fillContactFields uses the result to
        /// decide on its language fallback.
        /// </summary>
        private bool SetAndCheckSelectedValue(DropDownList dropdown, string value)
        {
            bool result = false;
            if (dropdown == null || dropdown.Items == null) return result;

            if (string.IsNullOrEmpty(value))
            {
                dropdown.SelectedIndex = -1;
                return result;
            }
            else
            {
                dropdown.SelectedIndex = -1;
                foreach (ListItem li in dropdown.Items)
                {
                    if (li.Value.Trim().Equals(value, StringComparison.OrdinalIgnoreCase))
                    {
                        li.Selected = true;
                        result = true;
                        break;
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Returns the selected value, or defaultValue when the list is missing or nothing is
        /// selected.
        /// </summary>
        private string GetSelectedValue(DropDownList dropdown, string defaultValue)
        {
            if (dropdown == null || dropdown.Items == null || dropdown.SelectedIndex < 0 || dropdown.SelectedItem == null) return defaultValue;

            return dropdown.SelectedValue;
        }

        /// <summary>
        /// Hides both company type buttons when ContactDisableCompanySearch is "1" or exactly
        /// lowercase "true"; an empty setting counts as "0". It only ever hides them, never shows
        /// them.
        /// </summary>
        public void CheckCUKeyAndInvisibleImbCompany()
        {
            string settingValue = Renmenex.ContentUpdate.Utility.GetSettingValue("ContactDisableCompanySearch").ToString();
            string showCompanyButtons = string.IsNullOrEmpty(settingValue) ? "0" : settingValue;
            if ("1".Equals(showCompanyButtons) || "true".Equals(showCompanyButtons))
            {
                imbCompanyTypeA.Visible = false;
                imbCompanyTypeB.Visible = false;
            }
        }
        #endregion

        #region Fill Dropdowns
        /// <summary>
        /// Each FillDdl method binds a new list for the given language to its dropdown. DataBind
        /// replaces the existing items, so any selection must be set again afterwards, which
        /// fillContactFields does after each fallback refill.
        /// </summary>
        public void FillDdlSalutation(bool showAll, int ilang)
        {
            ddlSalutationID.DataSource = new Renmenex.Contact.Salutations(showAll, ilang);
            ddlSalutationID.DataBind();
        }

        public void FillDdlTitle(bool showAll, int ilang)
        {
            ddlTitleID.DataSource = new Renmenex.Contact.Titles(ilang, showAll);
            ddlTitleID.DataBind();
        }

        public void FillDdlPosition(bool showAll, int ilang)
        {
            ddlPositionID.DataSource = new Renmenex.Contact.Positions(ilang, showAll);
            ddlPositionID.DataBind();
        }

        public void FillDdlJob(bool showAll, int ilang)
        {
            ddlJobID.DataSource = new Renmenex.Contact.Jobs(ilang, showAll);
            ddlJobID.DataBind();
        }

        public void FillDdlBranch(bool showAll, int ilang)
        {
            ddlBranchID.DataSource = new Renmenex.Contact.Branches(ilang, showAll);
            ddlBranchID.DataBind();
        }

        public void FillDdlDepartment(bool showAll, int ilang)
        {
            ddlDepartementID.DataSource = new Renmenex.Contact.Departments(ilang, showAll);
            ddlDepartementID.DataBind();
        }

        public void FillDdlCountry(bool showAll, int ilang)
        {
            ddlCountryCode.DataSource = new Renmenex.Contact.Countries(ilang, showAll);
            ddlCountryCode.DataBind();
        }

        public void FillDdlContactStatus(int ilang)
        {
            ddlContactStatus.DataSource = new Renmenex.Contact.ContactStates(ilang);
            ddlContactStatus.DataBind();
        }

        /// <summary>
        /// The supplement lists 1 to 4 each have their own dropdown; any other number binds
        /// nothing.
        /// </summary>
        public void FillDdlSupplementId(int ilang, bool showAll, int supplementNumber)
        {
            switch (supplementNumber)
            {
                case 1:
                    ddladrSupplementID1.DataSource = new Renmenex.Contact.Supplements(ilang, showAll, 1);
                    ddladrSupplementID1.DataBind();
                    break;
                case 2: 
                    ddladrSupplementID2.DataSource = new Renmenex.Contact.Supplements(ilang, showAll, 2);
                    ddladrSupplementID2.DataBind();
                    break;
                case 3: 
                    ddladrSupplementID3.DataSource = new Renmenex.Contact.Supplements(ilang, showAll, 3);
                    ddladrSupplementID3.DataBind();
                    break;
                case 4: 
                    ddladrSupplementID4.DataSource = new Renmenex.Contact.Supplements(ilang, showAll, 4);
                    ddladrSupplementID4.DataBind();
                    break;
            }
        }

        public void FillDdlRegion(bool showAll, int ilang)
        {
            ddladrRegionID.DataSource = new Renmenex.Contact.Regions(ilang, showAll);
            ddladrRegionID.DataBind();
        }

        public void FillDdlDistrict(bool showAll, int ilang)
        {
            ddladrDistrictID.DataSource = new Renmenex.Contact.Districts(ilang, showAll);
            ddladrDistrictID.DataBind();
        }

        public void FillDdlSalutationLong(bool showAll, int ilang)
        {
            ddlSalutationLongID.DataSource = new Renmenex.Contact.SalutationsLong(showAll, ilang);
            ddlSalutationLongID.DataBind();
        }

        public void FillDdlSex(bool showAll, int ilang)
        {
            ddlSexID.DataSource = new Renmenex.Contact.Sexes(ilang, showAll);
            ddlSexID.DataBind();
        }

        public void FillDdlMarialStatus(bool showAll, int ilang)
        {
            ddlMaritalStatusID.DataSource = new Renmenex.Contact.MaritalStates(ilang, showAll);
            ddlMaritalStatusID.DataBind();
        }

        /// <summary>
        /// Concatenates the Hash of every row whose FormDefinitionId equals the form selected in
        /// ddlFormExtAccess. Example: two matching rows abc and def give abcdef, a single row gives
        /// its own hash, and no match or no selection gives "".
        /// </summary>
        private string GetHashvalue(DataTable dtHash)
        {
            string hashValue = ddlFormExtAccess.SelectedItem == null
                                ? ""
                                : dtHash.Rows.Cast<DataRow>().Where(row => row["FormDefinitionId"].ToString() == ddlFormExtAccess.SelectedValue).Aggregate("", (current, row) => current + string.Format("{0}", row["Hash"].ToString()));
            return hashValue;
        }

        #endregion
    }
}
