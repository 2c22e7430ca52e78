/*
 * Renders a configurable newsletter sign-up form as a user control and registers or reactivates
 * the submitter as a contact. Page_Load reads the language, labelling code and form number from
 * the query string and merges the posted topic checkboxes into CatTopicID. It then loads
 * translated texts and shows, requires or hides fields according to the form's stored field
 * settings, reaching each control by joining a prefix to the field name. butSave_Click looks up
 * the contact by e-mail and either creates one, adds topics to an opted-in one, replaces a
 * deregistered one, or resets the status of any other, then sends mails through BuildEmail and
 * redirects to a thank-you URL. Contact, CULabelling and SendMessage are shared fields, so each
 * step reads whatever the previous step left in them.
 */
using System;
using System.Data;
using Renmenex.PublicForms;
using System.Collections.Generic ;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Controls are reached both through these code-behind fields, whose names must match the
    /// markup IDs, and through FindControl lookups built from field names held in the database.
    /// </summary>
    public class NewsletterRegistration : System.Web.UI.UserControl
    {
        /// <summary>
        /// CULanguage resolves the active language code, and CULanguages supplies the items of the
        /// language drop-down.
        /// </summary>
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Languages CULanguages;
        /// <summary>
        /// Declared as Obj but assigned a ContentUpdate.Field in Page_Load. Each LoadByName call
        /// replaces the loaded content, so its fields must be read right after the load that
        /// matches them.
        /// </summary>
        protected Renmenex.ContentUpdate.Obj CULabelling;
        /// <summary>
        /// Source of the per-language field captions. Page_Load replaces the default instance with
        /// one built for Language.
        /// </summary>
        protected Renmenex.Contact.Labelling DBLabelling;
        protected Renmenex.Contact.Formfield Formfield;
        protected Renmenex.Contact.Contact Contact;
        /// <summary>
        /// Each is filled anew per request from Formfield. Only the first table is read, and each
        /// row has a "formfield" name plus a "visible" or "obligatory" column.
        /// </summary>
        protected DataSet DSVisibleFields;
        protected DataSet DSObligatoryFields;
        protected DataSet DSHiddenFields;
        protected System.Web.UI.HtmlControls.HtmlTable tblPerson;
        protected System.Web.UI.WebControls.Label lblUsername;
        /// <summary>
        /// May be absent from the markup, which setContact checks before reading it.
        /// </summary>
        protected System.Web.UI.WebControls.TextBox txbUsername;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvUsername;
        /// <summary>
        /// Typed as a plain UserControl but cast to CategoriesControl in Page_Load and
        /// butSave_Click, so the markup must place that type under this ID.
        /// </summary>
        protected System.Web.UI.UserControl Categories1;
        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        /// <summary>
        /// One sender is reused for every mail in a request, and BuildEmail resets each property it
        /// uses before every Send.
        /// </summary>
        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();
        private PublicCategories PublicCategories = new PublicCategories();
        /// <summary>
        /// Maps topic ID to the posted checkbox value. GetCheckedValue fills it, and
        /// PublicCategories receives the same instance by reference.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();
        /// <summary>
        /// The "la" query value, appended to labelling names such as user_reg_A_ and
        /// user_thanks_A_.
        /// </summary>
        protected string LabellingCode;
        /// <summary>
        /// The form number from "fo" or "fi". It selects the field settings, the opt-in mode, the
        /// category object and the info-mail labelling.
        /// </summary>
        protected int VisibleForm;
        protected string Language;
        /// <summary>
        /// Comma-separated topic IDs from the posted CatTopicID field. GetCheckedValue wraps the
        /// list in leading and trailing commas so that a search for ",ID," only matches whole IDs.
        /// </summary>
        protected string CatTopicID;
        /// <summary>
        /// Posted list of bracketed "ID_suffix" entries, each naming a topic checkbox to read.
        /// </summary>
        protected string LangFormName;
        protected System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
        protected System.Web.UI.WebControls.Label EmailLabel;
        protected System.Web.UI.WebControls.Literal lblEmail;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvEmail;
        protected System.Web.UI.WebControls.RegularExpressionValidator revEmail;
        protected System.Web.UI.WebControls.TextBox txbEmail;
        /// <summary>
        /// From here on, controls follow the naming pattern the field methods rely on. For a field
        /// name X, rowX is its container, lblX its caption Literal, rfvX or rvaX its validator, and
        /// txbX or ddlX its input.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMailFormatID;
        protected System.Web.UI.WebControls.Label MailFormatIDLabel;
        protected System.Web.UI.WebControls.Literal lblMailFormatID;
        protected System.Web.UI.WebControls.RangeValidator rvaMailFormatID;
        protected System.Web.UI.WebControls.DropDownList ddlMailFormatID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSalutationID;
        protected System.Web.UI.WebControls.Literal lblSalutationID;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSalutationID;
        /// <summary>
        /// A RadioButtonList rather than a drop-down, so it can have no selection at all;
        /// setContact handles SelectedIndex -1.
        /// </summary>
        protected System.Web.UI.WebControls.RadioButtonList ddlSalutationID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowTitleID;
        protected System.Web.UI.WebControls.Label TitleIDLabel;
        protected System.Web.UI.WebControls.Literal lblTitleID;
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
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvMiddleName;
        protected System.Web.UI.WebControls.TextBox txbMiddleName;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCompany;
        protected System.Web.UI.WebControls.Label CompanyLabel;
        protected System.Web.UI.WebControls.Literal lblCompany;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCompany;
        protected System.Web.UI.WebControls.TextBox txbCompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPositionID;
        protected System.Web.UI.WebControls.Label PositionIDLabel;
        protected System.Web.UI.WebControls.Literal lblPositionID;
        protected System.Web.UI.WebControls.RangeValidator rvaPositionID;
        protected System.Web.UI.WebControls.DropDownList ddlPositionID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrJob_position;
        protected System.Web.UI.WebControls.Label PositionLabel;
        protected System.Web.UI.WebControls.Literal lbladrJob_position;
        protected System.Web.UI.WebControls.RequiredFieldValidator rvaPosition;
        protected System.Web.UI.WebControls.TextBox txbPosition;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowJobID;
        protected System.Web.UI.WebControls.Label JobIDLabel;
        protected System.Web.UI.WebControls.Literal lblJobID;
        protected System.Web.UI.WebControls.RangeValidator rvaJobID;
        protected System.Web.UI.WebControls.DropDownList ddlJobID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrJob;
        protected System.Web.UI.WebControls.Label JobLabel;
        protected System.Web.UI.WebControls.Literal lbladrJob;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvJob;
        protected System.Web.UI.WebControls.TextBox txbJob;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowBranchID;
        protected System.Web.UI.WebControls.Label BranchIDLabel;
        protected System.Web.UI.WebControls.Literal lblBranchID;
        protected System.Web.UI.WebControls.RangeValidator rvaBranchID;
        protected System.Web.UI.WebControls.DropDownList ddlBranchID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrBranch;
        protected System.Web.UI.WebControls.Label BranchLabel;
        protected System.Web.UI.WebControls.Literal lbladrBranch;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvBranch;
        protected System.Web.UI.WebControls.TextBox txbBranch;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowEmployeeID;
        protected System.Web.UI.WebControls.Label EmployeeIDLabel;
        protected System.Web.UI.WebControls.Literal lblEmployeeID;
        protected System.Web.UI.WebControls.RangeValidator rvaEmployeeID;
        protected System.Web.UI.WebControls.DropDownList ddlEmployeeID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrEmployee;
        protected System.Web.UI.WebControls.Label EmployeeLabel;
        protected System.Web.UI.WebControls.Literal lbladrEmployee;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvEmployee;
        protected System.Web.UI.WebControls.TextBox txbEmployee;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowDepartementID;
        protected System.Web.UI.WebControls.Label DepartementIDLabel;
        protected System.Web.UI.WebControls.Literal lblDepartementID;
        protected System.Web.UI.WebControls.RangeValidator rvaDepartementID;
        protected System.Web.UI.WebControls.DropDownList ddlDepartementID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDepartement;
        protected System.Web.UI.WebControls.Label DepartementLabel;
        protected System.Web.UI.WebControls.Literal lbladrDepartement;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvDepartement;
        protected System.Web.UI.WebControls.TextBox txbDepartement;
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
        protected System.Web.UI.WebControls.RangeValidator rvaSexID;
        protected System.Web.UI.WebControls.DropDownList ddlSexID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMaritalStatusID;
        protected System.Web.UI.WebControls.Label MaritalStatusLabel;
        protected System.Web.UI.WebControls.Literal lblMaritalStatusID;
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
        protected System.Web.UI.WebControls.RangeValidator rvaCountryCode;
        protected System.Web.UI.WebControls.DropDownList ddlCountryCode;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPostalCode;
        protected System.Web.UI.WebControls.Label PostalCodeLabel;
        protected System.Web.UI.WebControls.Literal lblPostalCode;
        protected System.Web.UI.WebControls.Literal lblCity;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPostalCode;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvCity;
        protected System.Web.UI.WebControls.TextBox txbPostalCode;
        protected System.Web.UI.WebControls.TextBox txbCity;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowRegion;
        protected System.Web.UI.WebControls.Label RegionLabel;
        protected System.Web.UI.WebControls.Literal lblRegion;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvRegion;
        protected System.Web.UI.WebControls.TextBox txbRegion;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrRegionID;
        protected System.Web.UI.WebControls.Label RetionIDLabel;
        protected System.Web.UI.WebControls.Literal lbladrRegionID;
        protected System.Web.UI.WebControls.RangeValidator rfvRegionID;
        protected System.Web.UI.WebControls.DropDownList ddlRegion;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDistrict;
        protected System.Web.UI.WebControls.Label DistrictLabel;
        protected System.Web.UI.WebControls.Literal lbladrDistrict;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvDistrict;
        protected System.Web.UI.WebControls.TextBox txbDistrict;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDistrictID;
        protected System.Web.UI.WebControls.Label DisctrictIDLabel;
        protected System.Web.UI.WebControls.Literal lbladrDistrictID;
        protected System.Web.UI.WebControls.RangeValidator rvaDistrictID;
        protected System.Web.UI.WebControls.DropDownList ddlDistrict;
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
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPhone3;
        protected System.Web.UI.WebControls.TextBox txbPhone3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone4;
        protected System.Web.UI.WebControls.Label Phone4Label;
        protected System.Web.UI.WebControls.Literal lbladrPhone4;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPhone4;
        protected System.Web.UI.WebControls.TextBox txbPhone4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone5;
        protected System.Web.UI.WebControls.Label Phone5Label;
        protected System.Web.UI.WebControls.Literal lbladrPhone5;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPhone5;
        protected System.Web.UI.WebControls.TextBox txbPhone5;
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
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvEmail2;
        protected System.Web.UI.WebControls.TextBox txbEmail2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowWeb;
        protected System.Web.UI.WebControls.Label WebLabel;
        protected System.Web.UI.WebControls.Literal lblWeb;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvWeb;
        protected System.Web.UI.WebControls.TextBox txbWeb;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrWeb2;
        protected System.Web.UI.WebControls.Label Web2Label;
        protected System.Web.UI.WebControls.Literal lbladrWeb2;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvWeb2;
        protected System.Web.UI.WebControls.TextBox txbWeb2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPassword;
        protected System.Web.UI.WebControls.Label PasswordLabel;
        protected System.Web.UI.WebControls.Literal lblPassword;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPassword;
        protected System.Web.UI.WebControls.TextBox txbPassword;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowLanguageID;
        protected System.Web.UI.WebControls.Label LanguageIDLabel;
        protected System.Web.UI.WebControls.Literal lblLanguageID;
        protected System.Web.UI.WebControls.RangeValidator rvaLanguageID;
        protected System.Web.UI.WebControls.DropDownList ddlLanguageID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement1;
        protected System.Web.UI.WebControls.Label Supplement1Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement1;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSupplement1;
        protected System.Web.UI.WebControls.TextBox txbSupplement1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement2;
        protected System.Web.UI.WebControls.Label Supplement2Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement2;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSupplement2;
        protected System.Web.UI.WebControls.TextBox txbSupplement2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement3;
        protected System.Web.UI.WebControls.Label Supplement3Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement3;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSupplement3;
        protected System.Web.UI.WebControls.TextBox txbSupplement3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement4;
        protected System.Web.UI.WebControls.Label Supplement4Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement4;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSupplement4;
        protected System.Web.UI.WebControls.TextBox txbSupplement4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement5;
        protected System.Web.UI.WebControls.Label Supplement5Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplement5;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvSupplement5;
        protected System.Web.UI.WebControls.TextBox txbSupplement5;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID1;
        protected System.Web.UI.WebControls.Label SupplementID1Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID1;
        protected System.Web.UI.WebControls.RangeValidator rvaSupplementID1;
        protected System.Web.UI.WebControls.DropDownList ddlSupplement1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID2;
        protected System.Web.UI.WebControls.Label SupplementID2Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID2;
        protected System.Web.UI.WebControls.RangeValidator rvaSupplementID2;
        protected System.Web.UI.WebControls.DropDownList ddlSupplement2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID3;
        protected System.Web.UI.WebControls.Label SupplementID3Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID3;
        protected System.Web.UI.WebControls.RangeValidator rvaSupplementID3;
        protected System.Web.UI.WebControls.DropDownList ddlSupplement3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID4;
        protected System.Web.UI.WebControls.Label SupplementID4Label;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID4;
        protected System.Web.UI.WebControls.RangeValidator rvaSupplementID4;
        protected System.Web.UI.WebControls.DropDownList ddlSupplement4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowComment;
        protected System.Web.UI.WebControls.Label CommentLabel;
        protected System.Web.UI.WebControls.Literal lblComment;
        /// <summary>
        /// The only declared addrow control; setVisibleFields toggles it together with rowComment.
        /// </summary>
        protected System.Web.UI.HtmlControls.HtmlGenericControl addrowComment;
        protected System.Web.UI.WebControls.TextBox txbComment;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TextLabel;
        protected System.Web.UI.WebControls.Button butSave;
        protected System.Web.UI.HtmlControls.HtmlGenericControl Text2Label;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Fresh business objects are created on each request, postbacks included. CULabelling
            // receives a Field, which the Obj-typed field accepts.
            Contact = new Renmenex.Contact.Contact();
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULanguages = new Renmenex.ContentUpdate.Languages();
            DBLabelling = new Renmenex.Contact.Labelling();
            CULabelling = new Renmenex.ContentUpdate.Field();
            Formfield = new Renmenex.Contact.Formfield() ;

            // The raw "ln" value passes through GetActiveLanguage. The result is later converted
            // with Convert.ToInt32, so it must be a numeric string.
            Language = CULanguage.GetActiveLanguage(Utility.GetQueryString("ln", ""));
            LabellingCode = Utility.GetQueryString("la", "1");
            // "fo" is read first, with "1" as the fallback argument.
            VisibleForm = Convert.ToInt32(Utility.GetQueryString("fo", "1"));

            // Only when "fo" is absent or empty does "fi" decide the form, again with "1" as the
            // fallback. For example, a query with only fi=4 gives form 4, while fo=2 together with
            // fi=4 gives 2.
            if (String.IsNullOrEmpty(Request.QueryString["fo"])) {
                VisibleForm = Convert.ToInt32(Utility.GetQueryString("fi", "1"));
            }

            // Both posted values must be read before GetCheckedValue, which parses LangFormName
            // and rewrites CatTopicID.
            CatTopicID = Utility.GetFormRequest("CatTopicID", "");
            LangFormName = Utility.GetFormRequest("LangFormName", "");

            // Fills languageCheckedList. PublicCategories gets the same dictionary instance, so it
            // sees these entries later in butSave_Click.
            GetCheckedValue();
            PublicCategories.LanguageCheckedList = languageCheckedList;

            // Replaces the language-less instance created above. Labelling and setVisible read
            // captions through this one, so it must be set before they run.
            DBLabelling = new Renmenex.Contact.Labelling(Language);
            CULabelling.LanguageCode = Convert.ToInt32(Language);
            this.Labelling();

            // Runs on every request, so captions and row visibility are rebuilt each time. The
            // category control gets the language and form ID but no contact, since none exists
            // until saving.
            setVisible(VisibleForm);
            ((CategoriesControl)Categories1).LanguageID = Language;
            ((CategoriesControl)Categories1).ObjID = VisibleForm.ToString();
            ((CategoriesControl)Categories1).ContactID = null;

            // Validator settings and list items are set on the first load only. On postbacks they
            // are carried by view state, which stores these control properties when it is enabled.
            if (!Page.IsPostBack)
            {
                setObligatoryFields(VisibleForm);
                this.InitLists();
            }
            // Runs after InitLists, so the language list has items on the first load. On a
            // postback, Page_Load runs after posted data are loaded, so a hidden LanguageID
            // overrides the posted language choice.
            setHiddenFields(VisibleForm);
        }


        //Setzt die Übersetzungen
        private void Labelling()
        {
            // Texts come from the "user_reg_A_" object for this labelling code; for example,
            // LabellingCode "1" loads user_reg_A_1.
            CULabelling.LoadByName("user_reg_A_" + LabellingCode);

            TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
            Text2Label.InnerHtml = CULabelling.Fields["Text2Label"].Value;

            ValidationSummary1.HeaderText = CULabelling.Fields["HeaderText"].Value;
            // The save button text passes through EditorReplaceUmlaut with true before use.
            butSave.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);

            // This load replaces the fields read above, so every read from the user_reg_A_ object
            // must stay before this line.
            CULabelling.LoadByName("Message_Labelling");

            revEmail.Enabled = true;
            // The asterisks are removed from the e-mail caption and the Korrekt text is appended.
            // For example, caption "Email*" with Korrekt text T gives "Email T".
            revEmail.ErrorMessage = DBLabelling.GetString("Email").Replace("*", "") + " " + CULabelling.Fields["Korrekt"].Value;
        }


        // Setzt die sichbaren Felder laut Formbuilder-Einstellung
        private void setVisible(int Form)
        {
            // Rows are applied in table order, each setting the caption and visibility of one
            // field name. If the table is empty, every row keeps its markup visibility.
            DSVisibleFields = Formfield.VisibleFields(Form);
            for (int i = 0; i <= DSVisibleFields.Tables[0].Rows.Count - 1; i++)
            {
                setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
            }
        }

        /// <summary>
        /// row is a field name, not a control; the prefixes are added here.
        /// </summary>
        private void setVisibleFields(string row, bool visible)
        {
            // FindControl returns null for an unknown name, and casting null succeeds, so the
            // .Text access throws and the empty catch skips the caption. A control of another type
            // throws InvalidCastException, which is also swallowed.
            try{
                ((System.Web.UI.WebControls.Literal)(this.FindControl("lbl" + row))).Text = DBLabelling.GetString(row);
            }
            catch
            { }

            // The order matters. Row visibility is set first, so fields without an addrow control
            // are still shown or hidden before the second lookup throws into the empty catch. If
            // no row control exists, neither line takes effect.
            try
            {
                this.FindControl("row" + row).Visible = visible;
                this.FindControl("addrow" + row).Visible = visible;
            }
            catch
            { }

        }

        // Setzt die ObligatoryFields-Felder laut Formbuilder-Einstellung
        private void setObligatoryFields(int formular)
        {


            // Fetches which fields of this form are obligatory, then enables or disables their
            // validators and styles their inputs to match.
            DSObligatoryFields = Formfield.ObligatoryFields(formular);

            for (int i = 0; i <= DSObligatoryFields.Tables[0].Rows.Count - 1; i++)
            {
   
                String formfield = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();
                // A direct cast outside any try block, so the obligatory column must hold a
                // non-null boolean in every row.
                Boolean obligatory = (bool)DSObligatoryFields.Tables[0].Rows[i]["obligatory"];

                if (obligatory)
                {
                    // For a drop-down field the rfv lookup is null, so this block stops at its
                    // first line and the rva block does the work. For a text field the rva block
                    // stops instead. Either way, the block for the missing validator ends in the
                    // empty catch.
                    try
                    {
                        ((System.Web.UI.WebControls.RequiredFieldValidator)(this.FindControl("rfv" + formfield))).Enabled = true;
                        ((System.Web.UI.WebControls.RequiredFieldValidator)(this.FindControl("rfv" + formfield))).ErrorMessage = DBLabelling.GetString(formfield).Replace("*", "");
                        // City and PostalCode get their own size-specific classes. SalutationID
                        // has an rfv but no txb control, so its validator is enabled and captioned
                        // before the CssClass access throws.
                        if (formfield == "City")
                        {
                            ((System.Web.UI.WebControls.TextBox)(this.FindControl("txb" + formfield))).CssClass = "MiddleValidation";
                        }
                        else if (formfield == "PostalCode")
                        {
                            ((System.Web.UI.WebControls.TextBox)(this.FindControl("txb" + formfield))).CssClass = "SmallValidation";
                        }
                        else
                        {
                            ((System.Web.UI.WebControls.TextBox)(this.FindControl("txb" + formfield))).CssClass = "validation";
                        }
                    }
                    catch
                    { }
                    // The rva validators guard the drop-downs. The caption with asterisks stripped
                    // becomes the message, and the list gets the "validation" class.
                    try
                    {
                        ((System.Web.UI.WebControls.RangeValidator)(this.FindControl("rva" + formfield))).Enabled = true;
                        ((System.Web.UI.WebControls.RangeValidator)(this.FindControl("rva" + formfield))).ErrorMessage = DBLabelling.GetString(formfield).Replace("*", "");
                        ((System.Web.UI.WebControls.DropDownList)(this.FindControl("ddl" + formfield))).CssClass = "validation";
                    }
                    catch
                    { }
                }
                else
                {
                    // For non-obligatory fields, both validator kinds are disabled in separate try
                    // blocks, so a missing one does not stop the other from being disabled.
                    try
                    {
                        ((System.Web.UI.WebControls.RequiredFieldValidator)(this.FindControl("rfv" + formfield))).Enabled = false;
                    }
                    catch
                    { }
                    try
                    {
                        ((System.Web.UI.WebControls.RangeValidator)(this.FindControl("rva" + formfield))).Enabled = false;
                    }
                    catch
                    { }
                }
            }
            // Set whether or not SalutationID appears in the table, so the radio list's validator
            // always has a message.
            rfvSalutationID.ErrorMessage = DBLabelling.GetString("SalutationID").Replace("*", "");
        }


        /// <summary>
        /// Only the name LanguageID is acted on; other names in the hidden table have no effect
        /// here.
        /// </summary>
        private void setHiddenFields(int formular)
        {

            DSHiddenFields = Formfield.HiddenFields(formular);

            for (int i = 0; i <= DSHiddenFields.Tables[0].Rows.Count - 1; i++)
            {

                String formfield = DSHiddenFields.Tables[0].Rows[i]["formfield"].ToString();

                if (formfield == "LanguageID")
                {
                    // Clears the current selection first, because a DropDownList allows only one
                    // selected item. It then selects the item whose value equals Language, so that
                    // value must exist in the list.
                    ddlLanguageID.SelectedIndex = -1;
                    ddlLanguageID.Items.FindByValue(Language).Selected = true;
                    // Hides the language row, so the contact's language comes only from the query
                    // string.
                    FindControl("rowLanguageID").Visible = false;
                }
            }
        }


        protected void butSave_Click(object sender, System.EventArgs e)
        {
            // Nothing is saved or sent unless every enabled validator has passed.
            if (Page.IsValid)
            {
                // GetContactID returns "0" for an e-mail address that has no existing contact.
                string ContactID = Address.GetContactID(txbEmail.Text);

                if (ContactID == "0")
                {
                    // setContact must come before Save. Search after Save loads the new ID that
                    // SaveContactCategories needs.
                    this.setContact();
                    Contact.Save();
                    Contact.Search(); //zeitweilige ID wird ausgelesen
                    ((CategoriesControl)Categories1).SaveContactCategories(Contact.ContactID);
                    this.BuildEmail("user_reg_mail", false);
                }
                else
                {
                    // For an existing contact, the posted form fields are not written in the
                    // status-3 branch or the reset branch; only the status and topics change.
                    Contact.Load(ContactID);
                    // Status 3: only topics are added, and no registration mail is sent.
                    if (Contact.ContactStatus == "3"  ) //Bereits Opt-In-Kontakt -> ggf. Themenwechsel
                    {
                        //*** Thema checked - für Kontakt in 'Opt-In-Categories' ohne 'Topic' eintragen, wenn nicht bereits vorhanden ***
                        if (Address.CheckUserCategoriesOptIn(Contact.Email, CatTopicID) )
                        {
                            // CatTopicID here is the comma-wrapped list built by GetCheckedValue.
                            PublicCategories.saveCategories(CatTopicID, Contact.ContactID);
                        }
                    }
                    else
                    {
                        // && binds tighter than ||, so this reads as (status 9 and at least 90
                        // days since the status change) or status 10. For example, status 9
                        // changed 120 days ago replaces the record, while status 9 changed 30 days
                        // ago falls through to the else branch.
                        if (Contact.ContactStatus == "9" && System.DateTime.Now.Subtract(Contact.Status_Change_Date).TotalDays >= 90 || Contact.ContactStatus == "10") //Kontakt ist deregistriert
                        {
                            // The old record is saved with status 200. A new Contact is then built
                            // from the form and saved, and Search fills in its ID. Categories1 is
                            // not saved in this branch.
                            Contact.ContactStatus = "200";
                            Contact.Save();
                            Contact = new Renmenex.Contact.Contact();
                            this.setContact();
                            Contact.Save();
                            Contact.Search();
                        }
                        else
                        {
                            // Any other status is reset to 3, or to 2 when the form's opt-in mode
                            // is "2" or "3", and then updated.
                            Contact.ContactStatus = "3";
                            if (Address.GetOptInMode(VisibleForm) == "2") { Contact.ContactStatus = "2"; }     //Opt-In mit Bestätigungsmail
                            if (Address.GetOptInMode(VisibleForm) == "3") { Contact.ContactStatus = "2"; }     //Opt-In mit Bestätigungsmail & Double-Opt-In
                            Contact.Update();
                   
                        }
                        // Uses whichever Contact is current, which in the replace branch is the
                        // new record.
                        this.BuildEmail("user_reg_mail", false);
                    }
                }
                // Every branch ends with the form's info mail sent twice: first to the contact,
                // then with AdditionalText to the address in AdditionalToEmail.
                this.BuildEmail("user_info_mail_" + VisibleForm.ToString(), false);
                this.BuildEmail("user_info_mail_" + VisibleForm.ToString(), true);

                // The thanks labelling is loaded last because BuildEmail overwrote CULabelling.
                // Response.Redirect ends the request.
                CULabelling.LoadByName("user_thanks_A_" + LabellingCode);
                Response.Redirect(CULabelling.Fields["URL"].Plaintext);
            }
        }



        /// <summary>
        /// Fills the shared SendMessage from the named labelling object and the current Contact,
        /// then sends. With AdditionalText false the mail goes to the contact; with true it goes to
        /// AdditionalToEmail, with AdditionalText prefixed to the body.
        /// </summary>
        private void BuildEmail(string LoadLabellingName, bool AdditionalText)
        {
            // Email Inhalt
            CULabelling.LoadByName(LoadLabellingName);

            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
            SendMessage.Recipient = Contact.Email;
            // The alias is cleared on every call, so no alias from an earlier mail carries over.
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;
            string text = CULabelling.Fields["Text"].Plaintext;
            if (AdditionalText)
            {
                // Overrides the contact recipient set above.
                SendMessage.Recipient = CULabelling.Fields["AdditionalToEmail"].Plaintext;
                text = CULabelling.Fields["AdditionalText"].Plaintext + text;
            }

            // The base URL keeps everything up to and including the last "/", and the search
            // covers the query string too. For example, a request ending in "/forms/reg.aspx?fo=2"
            // becomes one ending in "/forms/".
            string baseUrl = Request.Url.ToString();
            int i = baseUrl.LastIndexOf("/") + 1;
            baseUrl = baseUrl.Substring(0, i); // http://www.example.com/forms/contact/            

            // ReplaceContact gets the contact, the message text, the base URL and an empty final
            // argument, and its result becomes the body.
            SendMessage.Body = Address.ReplaceContact(Contact, text, baseUrl, "");
            SendMessage.Send();
        }

        /// <summary>
        /// Copies every input into Contact and sets the status, password, code and IP. It runs only
        /// for new records, right before Save.
        /// </summary>
        private void setContact()
        {
            // A RadioButtonList reports -1 when nothing is chosen, and salutation "1" is used in
            // that case.
            if (ddlSalutationID.SelectedIndex < 0)
            {
                Contact.SalutationID = "1";
            }
            else
            {
                Contact.SalutationID = ddlSalutationID.SelectedItem.Value;
            }

            // A DropDownList that has items always reports one as selected, the first by default,
            // so each list bound in InitLists needs at least one item.
            Contact.TitleID = ddlTitleID.SelectedItem.Value;
            Contact.SurName = txbSurName.Text;
            Contact.FirstName = txbFirstName.Text;
            Contact.Company = txbCompany.Text;
            Contact.PositionID = ddlPositionID.SelectedItem.Value;
            Contact.JobID = ddlJobID.SelectedItem.Value;
            Contact.BranchID = ddlBranchID.SelectedItem.Value;
            Contact.EmployeeID = ddlEmployeeID.SelectedItem.Value;
            Contact.DepartementID = ddlDepartementID.SelectedItem.Value;
            Contact.DateOfBirth = txbDateOfBirth.Text;
            Contact.CompanyFormation = txbCompanyFormation.Text;
            Contact.SexID = ddlSexID.SelectedItem.Value;
            Contact.MaritalStatusID = ddlMaritalStatusID.SelectedItem.Value;
            Contact.Middlename = txbMiddleName.Text;
            Contact.JobPosition = txbPosition.Text;
            Contact.Job = txbJob.Text;
            Contact.Branch = txbBranch.Text;
            Contact.Employee = txbEmployee.Text;
            Contact.Departement = txbDepartement.Text;
            Contact.Address1 = txbAddress1.Text;
            Contact.Address2 = txbAddress2.Text;
            Contact.PostBox = txbPostBox.Text;
            Contact.CountryCode = ddlCountryCode.SelectedItem.Value;
            Contact.PostalCode = txbPostalCode.Text;
            Contact.City = txbCity.Text;
            Contact.Region = txbRegion.Text;
            Contact.RegionID = ddlRegion.SelectedItem.Value;
            Contact.District = txbDistrict.Text;
            Contact.DistrictID = ddlDistrict.SelectedItem.Value;
            Contact.Phone = txbPhone.Text;
            Contact.PhoneCompany = txbPhoneCompany.Text;
            Contact.Mobile = txbMobile.Text;
            Contact.Fax = txbFax.Text;
            Contact.Email = txbEmail.Text;
            Contact.Web = txbWeb.Text;
            Contact.Phone3 = txbPhone3.Text;
            Contact.Phone4 = txbPhone4.Text;
            Contact.Phone5 = txbPhone5.Text;
            Contact.Email2 = txbEmail2.Text;
            Contact.Web2 = txbWeb2.Text;
            // The same status rule as in butSave_Click: 3 by default and 2 for opt-in modes "2"
            // and "3". For example, mode "1" keeps 3.
            Contact.ContactStatus = "3";
            if (Address.GetOptInMode(VisibleForm) == "2") { Contact.ContactStatus = "2"; }     //Opt-In mit Bestätigungsmail
            if (Address.GetOptInMode(VisibleForm) == "3") { Contact.ContactStatus = "2"; }     //Opt-In mit Bestätigungsmail & Double-Opt-In
            // The generated password is kept unless the user typed one.
            Contact.Password = Address.getPassword();
            if (txbPassword.Text != "")
            {
                Contact.Password = txbPassword.Text;
            }
            Contact.LanguageID = ddlLanguageID.SelectedItem.Value;
            Contact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
            Contact.Comment = txbComment.Text;
            Contact.Code = Address.getCode();
            Contact.Supplement1 = txbSupplement1.Text;
            Contact.Supplement2 = txbSupplement2.Text;
            Contact.Supplement3 = txbSupplement3.Text;
            Contact.Supplement4 = txbSupplement4.Text;
            Contact.Supplement5 = txbSupplement5.Text;
            Contact.Supplement1ID = ddlSupplement1.SelectedItem.Value;
            Contact.Supplement2ID = ddlSupplement2.SelectedItem.Value;
            Contact.Supplement3ID = ddlSupplement3.SelectedItem.Value;
            Contact.Supplement4ID = ddlSupplement4.SelectedItem.Value;
            // Stores the client address reported for this request.
            Contact.IP = Request.UserHostAddress;
            if (txbUsername != null) { Contact.Username = txbUsername.Text; }
        }



        /// <summary>
        /// Binds every lookup list in the active language. It runs only on the first load, and
        /// setHiddenFields depends on the language list it fills.
        /// </summary>
        private void InitLists()
        {
            // Language must be numeric; the same integer goes to each language-aware source.
            int LanguageID = Convert.ToInt32(Language);

            // Load(0) fills the language collection before it is bound.
            CULanguages.Load(0);
            ddlLanguageID.DataSource = CULanguages;
            ddlLanguageID.DataBind();

            ddlCountryCode.DataSource = new Renmenex.Contact.Countries(LanguageID, false);
            ddlCountryCode.DataBind();

            ddlTitleID.DataSource = new Renmenex.Contact.Titles(LanguageID, false);
            ddlTitleID.DataBind();

            ddlSalutationID.DataSource = new Renmenex.Contact.Salutations(false, LanguageID);
            ddlSalutationID.DataBind();

            ddlPositionID.DataSource = new Renmenex.Contact.Positions(LanguageID, false);
            ddlPositionID.DataBind();

            ddlJobID.DataSource = new Renmenex.Contact.Jobs(LanguageID, false);
            ddlJobID.DataBind();

            ddlBranchID.DataSource = new Renmenex.Contact.Branches(LanguageID, false);
            ddlBranchID.DataBind();

            // EmployeeNumbers, and MailFormats below, are built without a language argument.
            ddlEmployeeID.DataSource = new Renmenex.Contact.EmployeeNumbers();
            ddlEmployeeID.DataBind();

            ddlDepartementID.DataSource = new Renmenex.Contact.Departments(LanguageID, false);
            ddlDepartementID.DataBind();

            ddlSexID.DataSource = new Renmenex.Contact.Sexes(LanguageID, false);
            ddlSexID.DataBind();

            ddlMaritalStatusID.DataSource = new Renmenex.Contact.MaritalStates(LanguageID, false);
            ddlMaritalStatusID.DataBind();

            ddlMailFormatID.DataSource = new Renmenex.Contact.MailFormats(false);
            ddlMailFormatID.DataBind();

            ddlRegion.DataSource = new Renmenex.Contact.Regions(LanguageID, false);
            ddlRegion.DataBind();

            ddlDistrict.DataSource = new Renmenex.Contact.Districts(LanguageID, false);
            ddlDistrict.DataBind();

            // The four supplement lists come from the same class, with their number 1 to 4 as the
            // third argument.
            ddlSupplement1.DataSource = new Renmenex.Contact.Supplements(LanguageID, false, 1);
            ddlSupplement1.DataBind();

            ddlSupplement2.DataSource = new Renmenex.Contact.Supplements(LanguageID, false, 2);
            ddlSupplement2.DataBind();

            ddlSupplement3.DataSource = new Renmenex.Contact.Supplements(LanguageID, false, 3);
            ddlSupplement3.DataBind();

            ddlSupplement4.DataSource = new Renmenex.Contact.Supplements(LanguageID, false, 4);
            ddlSupplement4.DataBind();
        }

        /// <summary>
        /// Merges the topic checkboxes into CatTopicID and languageCheckedList. A LangFormName of
        /// "[5_x][9_y]" splits on "]" into "[5_x" and "[9_y". Each entry has its "[" removed, its
        /// posted value is read under that name, and the part before "_" serves as the topic ID.
        /// </summary>
        private void GetCheckedValue()
        {
            //*** Topic Checkbox setzt hidden-Value 'CatTopicID' ggf wieder raus
            //*** '[348_True]'

            string[] IDAndValue = LangFormName.Split("]".ToCharArray() ,System.StringSplitOptions.RemoveEmptyEntries);
            
            //*** nur einmal "," vor u. nach CatTopicID hinzufügen
            if (!CatTopicID.EndsWith(",")) CatTopicID += ",";
            // After both checks, CatTopicID is wrapped in single commas: "" becomes ",", "4"
            // becomes ",4," and ",4," stays unchanged.
            if (!CatTopicID.StartsWith(",")) CatTopicID = "," + CatTopicID;
            
            // Entries are handled in order, so a checked entry protects its ID from removal by a
            // later unchecked entry with the same ID.
            foreach (string jj in IDAndValue)
            {
                string IDAndValueResult = jj.Replace("[", "");

                // An empty value means the checkbox was not posted, which is how an unchecked box
                // arrives.
                string CheckedValue = Utility.GetFormRequest(IDAndValueResult, "");
                // A name without "_" still yields one element, so index 0 is always present.
                string[] StrLangAndFormname = IDAndValueResult.Split(new char[] {'_'});

                // Checked: the ID is appended if missing, so ",4," with ID 9 becomes ",4,9,", and
                // the dictionary keeps the last value per ID. Unchecked: ",ID," is replaced by ","
                // unless the ID was already checked, so ",4,9," without 9 becomes ",4,".
                if (CheckedValue != string.Empty)
                {
                    //*** neue Topics bei mehrfachen Anmeldungen aufnehmen ***
                    if (CatTopicID.IndexOf("," + StrLangAndFormname[0] + ",") < 0) CatTopicID += StrLangAndFormname[0] + ",";

                    //*** falls bereits vorhanden, die 'TRUE'-Values für entspr. Sprachen entfernen ***
                    if (languageCheckedList.ContainsKey(StrLangAndFormname[0])) languageCheckedList.Remove(StrLangAndFormname[0]);

                    //*** Dictionary füllen mit ggf. mehrfach vorhandenen Topics u. 'True'-Values ***
                    languageCheckedList.Add(StrLangAndFormname[0], CheckedValue);
                }
                else
                {
                    //*** alle nicht enthaltenen Topics aus 'CatTopicID' entfernen ***
                    if (CatTopicID.IndexOf("," + StrLangAndFormname[0] + ",") >= 0 && !languageCheckedList.ContainsKey(StrLangAndFormname[0])) CatTopicID = CatTopicID.Replace("," + StrLangAndFormname[0] + ",", ",");
                }
            }
        }
    }
}
