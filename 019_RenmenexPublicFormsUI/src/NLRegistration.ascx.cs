/*
 * Renders a configurable newsletter registration form and, on save, creates or updates a contact,
 * stores its category-topic subscriptions and sends the configured mails. Page_Init resolves
 * FormID and FormLang, swaps in a salutation radio list when configured and binds the lookup
 * lists. Page_Load then loads labels, captcha, field visibility, mandatory markers, query-string
 * defaults and the categories control, in an order the later steps rely on. Server validators run
 * during the postback, and butSave_Click then branches on the stored contact's status. CatTopicID,
 * a comma-wrapped id list, and languageCheckedList, both built by GetCheckedValue, are the
 * selection state shared by validation, subscription and mail code; EnableEmailSearch adds an
 * advisor lookup mode.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Reflection;
using System.Globalization;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.Configuration;

using Microsoft.ApplicationBlocks.Data;

using Renmenex.ContentUpdate;
using DBTools = Renmenex.Contact.DBTools;
using Obj = Renmenex.ContentUpdate.Obj;
using Renmenex.Contact;
using Renmenex.Contact.UI.Controls;
using Renmenex.MessageHandler;
using SendMessage = Renmenex.MessageHandler.SendMessage;
using Renmenex.Utility;
using Renmenex.Notification;
using System.Diagnostics;
using Renmenex.SessionState;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    ///		Klasse:        NLRegistration<br/>
    ///		Kopie von:     -<br/>
    /// </summary>
    public partial class NLRegistration : System.Web.UI.UserControl
    {
        /// <summary>
        /// Shared content object that many methods reload with LoadByName. Whatever container was
        /// loaded last is what Fields[...] returns, so a read of a field such as "Disabled" depends
        /// on which method touched it before. Labelling, for example, leaves the nl_categories_B
        /// container loaded, and __CheckCaptcha and the mail builders replace it again.
        /// </summary>
        protected Field CULabelling;
        protected Language CULanguage;
        protected Languages CULanguages;
        /// <summary>
        /// Form-field caption lookup for the form language. Page_Load recreates it with FormLang
        /// before Labelling, setVisible and setObligatoryFields read captions and error messages
        /// from it.
        /// </summary>
        protected Renmenex.Contact.Labelling DBLabelling;
        /// <summary>
        /// Caption lookup for mail text. GetFieldLabelAndValue recreates it for every call with the
        /// requested mail language, so it can differ from the form language.
        /// </summary>
        protected Renmenex.Contact.Labelling MailLabelling;
        /// <summary>
        /// Per-field validation messages for this form and language. The per-field validators built
        /// in SetupValidationForEachField and AddFlexibleValidator read them, with
        /// DefaultRequiredFieldMessage as the fallback.
        /// </summary>
        protected ValidationLabelling ValLabelling;
        protected Renmenex.Contact.Formfield Formfield;
        /// <summary>
        /// Contact being registered or updated. Page_Load creates an empty one, butSave_Click fills
        /// it from the form or loads the stored record, and the "99" status branch replaces it with
        /// a fresh object.
        /// </summary>
        protected Renmenex.Contact.Contact Contact;
        /// <summary>
        /// Unsaved copy of the current form input, rebuilt by TmpUpdateContact. GetInputData uses
        /// it for contacts with status "3", so notification mails show what was typed rather than
        /// only the fields that the overwrite rules let through.
        /// </summary>
        protected Renmenex.Contact.Contact shadowContact;
        /// <summary>
        /// Visible-field configuration of the form, one row per field with formfield, visible,
        /// mandatory_area, overwrite and formfield_id columns. IsUpdate and FieldIsRequired filter
        /// it by field name.
        /// </summary>
        protected DataSet DSVisibleFields;
        /// <summary>
        /// Per-field obligatory flags of the form, loaded by setObligatoryFields on each call.
        /// </summary>
        protected DataSet DSObligatoryFields;
        /// <summary>
        /// Hidden-field configuration of the form. setHiddenFields uses it for the language row and
        /// SetDefaultValue uses it for query-string defaults.
        /// </summary>
        protected DataSet DSHiddenFields;

        /// <summary>
        /// Form id. When the host leaves it at 0, Page_Init reads it from the query string,
        /// preferring "fo" over "fi".
        /// </summary>
        public int FormID;
        /// <summary>
        /// Form id as a string, used as the suffix of container names and passed to category, mail
        /// and welcome-newsletter code. int.Parse and Convert.ToInt32 are applied to it, so it must
        /// hold an integer before a save or a category check runs.
        /// </summary>
        public string FormLabel;

        private Address Address         = new Address();
        private Utility Utility         = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        private SendMessage SendMessage = new SendMessage();
        private PublicCategories  PublicCategories  = new PublicCategories();

        /// <summary>
        /// Switches the control into advisor mode: email search, save through butSave2,
        /// stored-procedure subscription saving and no redirect after saving.
        /// </summary>
        public bool EnableEmailSearch = false;
        /// <summary>
        /// When true, the email search emits a script that scrolls to the form after a contact is
        /// found.
        /// </summary>
        public bool EnableAutoScroll = true;
        /// <summary>
        /// Form language id. A negative value means unset, and Page_Init then reads it from the
        /// "ln" query parameter, falling back to 0.
        /// </summary>
        public int FormLang = -1;
        /// <summary>
        /// Language for notification mails. "-1" means not chosen, and BuildNotificationMail then
        /// uses FormLang; the valid and topic-pending branches of butSave_Click set it to the
        /// contact's language first.
        /// </summary>
        public string sendMailLang = "-1";

        //
        // Variablen fuer Debug-Zwecke
        //
        private string _mDebugInfo = string.Empty;

        /// <summary>
        /// Set by __ActivateCaptcha from the form container. It decides whether butSave_Click
        /// checks the captcha and whether setVisible keeps rowCaptcha in the ordered list.
        /// </summary>
        private bool _isCaptchaActivated = false;

        /// <summary>
        /// When true, postal code and city use their own rows and controls with a "1" suffix
        /// (rowPostalCode1, txbCity1 and so on) instead of the combined postal-code row. Page_Load
        /// sets it before setVisible, setObligatoryFields and every later name mapping read it.
        /// </summary>
        private bool _isPostalCitySeparated = false;

        /// <summary>
        /// Set by InitMandatoryValues from the FlexibleMandatoryFormField setting. When false,
        /// FieldIsRequired returns true for every field.
        /// </summary>
        private bool FlexibleField = false;
        /// <summary>
        /// Built by InitMandatoryValues in flexible mode from the formfield_ids column of the
        /// matching rows, so rows holding "3, 7" and "9" give ",3,7,9,".
        /// </summary>
        private string MandatoryFormFields = string.Empty; //CSV string with format ',ID1,ID2,ID3,' to search easier

        //flexible field
        private string CurrentSendEmailCatTopicId = string.Empty;

        /// <summary>
        /// selected category topic ids
        /// </summary>
        protected string CatTopicID;

        /// <summary>
        /// Tooltip suffix appended to the caption of every required field, loaded from
        /// AdviceToolTipLabel in Labelling.
        /// </summary>
        protected string Required;
        /// <summary>
        /// Category-topic ids whose selection makes the name and address fields mandatory.
        /// InitMandatoryValues fills it from the database in flexible mode, otherwise from a
        /// setting; a first entry of "-1" switches the check off in cv_ServerValidate.
        /// </summary>
        private string[] CatSaveMandatoryFormField;
        /// <summary>
        /// Maps a category-topic id to the comma list of language ids posted for that topic, for
        /// example "12" to "1,3". GetCheckedValue fills it, and the subscription, history and
        /// notification code read it.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();

        /// <summary>
        /// Rows of the categories control's visible topics that were selected in this post and were
        /// not pre-checked, filled in butSave_Click and read by the topic notification and
        /// mail-data code.
        /// </summary>
        private DataTable SubscribedTable;
        /// <summary>
        /// Part of SubscribedTable whose topics the contact did not already have before this save,
        /// used for per-topic notifications of existing contacts.
        /// </summary>
        private DataTable NewOnlySubscribedTable;
        /// <summary>
        /// Comma list of the topics the contact had subscribed before this save, for example "4,9".
        /// It stays empty for new contacts, and BuildNotificationPerTopic then uses the whole
        /// SubscribedTable.
        /// </summary>
        private string CurrentTopicCategoryIdList;
        /// <summary>
        /// Query-string parameters merged with every non-empty posted form value, with the form
        /// value winning. SetDefaultValue and the category preselection read it.
        /// </summary>
        private NameValueCollection QueryStringColection;

        /// <summary>
        /// client script configuration for the parent/child category validation
        /// </summary>
        /// <value></value>
        public string parentCatConfig { get; set; }

        /// <summary>
        /// Lazy cache of IsValidationForEachField; null means the form container has not been read
        /// yet.
        /// </summary>
        private Nullable<bool> validationForEachField = null;
        /// <summary>
        /// Lazy cache of DefaultRequiredFieldMessage; null or empty makes the getter read the
        /// container again.
        /// </summary>
        private string defaultRequiredFieldMessage = null;
        /// <summary>
        /// Lazy cache of UsePlaceHolderForTextField; null means not read yet.
        /// </summary>
        private Nullable<bool> placeHolderForTextField = null;
        /// <summary>
        /// Lazy cache of UseRadioForSalutation, first read in Page_Init; null means not read yet.
        /// </summary>
        private Nullable<bool> radioForSalutation = null;
        /// <summary>
        /// Lazy cache of CountryConfirmCatId. Null means not loaded, and an empty string means the
        /// country confirmation is off, which InitCountryConfirmScript forces in advisor mode.
        /// </summary>
        private string countryConfirmCatId = null;
        /// <summary>
        /// Set in Labelling from the advisor container. When true, the email search also loads
        /// contacts in the pending state.
        /// </summary>
        private bool allowPendingContacts = false;

        /// <summary>
        /// Posted list of the per-topic language input names, parsed by GetCheckedValue.
        /// </summary>
        protected string LangFormName;

        /// <summary>
        /// Optional-field settings built in SetupOptionalFields. When active, setVisible moves
        /// fields without a mandatory_area flag into optionalContainer.
        /// </summary>
        public OptionallyFieldsSetting OptionallyFieldsSetting;
        /// <summary>
        /// Data-protection settings built from their own container in SetupOptionalFields.
        /// </summary>
        public DataSecurityProtection DataSecurityProtection;

        /// <summary>
        /// Runs before postback data is loaded, which is why the salutation radio list is added
        /// here: a control added this early receives its posted selection. FormLang is resolved
        /// before UseRadioForSalutation is first read, because that getter caches the value for the
        /// language it loads with.
        /// </summary>
        protected void Page_Init(object sender, System.EventArgs e)
        {
            // A FormID set by the host wins; only 0 makes the query string count.
            if (FormID == 0)
            {
                // "fo" takes precedence when present; otherwise "fi" is read with "1" passed as
                // the fallback.
                if (String.IsNullOrEmpty(Request.QueryString["fo"]))
                {
                    FormID = Convert.ToInt32(Utility.GetQueryString("fi", "1"));
                }
                else
                {
                    FormID = Convert.ToInt32(Utility.GetQueryString("fo", "1"));
                }
            }

            if (FormLang < 0)
            {
                // A missing or empty "ln" gives language 0; a non-numeric value makes
                // Convert.ToInt32 throw.
                FormLang = String.IsNullOrEmpty(Request.QueryString["ln"]) ? 0 : Convert.ToInt32(Utility.GetQueryString("ln", "0"));
            }

            if (UseRadioForSalutation)
            {
                // The new RadioButtonList reuses the ID "ddlSalutationID", so FindControl on
                // rowSalutationID now finds the radio list. The designer field ddlSalutationID
                // still points to the removed dropdown, which InitLists binds and GetSalutationId
                // falls back to.
                DropDownList ddlSalutation = rowSalutationID.FindControl("ddlSalutationID") as DropDownList;
                if (ddlSalutation != null)
                {
                    rowSalutationID.Controls.Remove(ddlSalutation);
                    RadioButtonList newRbl = new RadioButtonList();
                    newRbl.ID = "ddlSalutationID";
                    newRbl.CssClass = "RadioButton";
                    newRbl.DataValueField = "ID";
                    newRbl.DataTextField = "SalutationSingular";
                    newRbl.RepeatDirection = RepeatDirection.Horizontal;
                    newRbl.RepeatLayout = RepeatLayout.Flow;
                    rowSalutationID.Controls.Add(newRbl);
                }
            }

            // Lookup lists are bound before SetupOptionalFields and before Page_Load, whose steps
            // select values in them.
            InitLists();
            SetupOptionalFields(FormID, FormLang);
        }

        /// <summary>
        /// Emits a jQuery snippet that shows the element #CountryConfirm only while the checkbox of
        /// the configured category "#cat&lt;id&gt;" is checked. It runs first in Page_Load, and
        /// nothing is emitted when CountryConfirmCatId is empty.
        /// </summary>
        protected void InitCountryConfirmScript()
        {
            // Setting the cache field to an empty string keeps the getter from loading the
            // container, so in advisor mode both this script and CountryConfirm_ServerValidate are
            // skipped.
            if (EnableEmailSearch)
            {
                // JS is disabled for NL advisor version
                countryConfirmCatId = "";
            }

            if (!string.IsNullOrEmpty(CountryConfirmCatId))
            {
                // The script runs on document ready as well as on change, so after a postback the
                // box's visibility matches the restored checkbox.
                CountryConfirmScript.Text = @"
                            <script type='text/javascript'>
	                            $(document).ready(function(){ 
		                            function displayCountryConfirm() {
			                            if ($('#cat" + CountryConfirmCatId + @"').is(':checked')) {
				                            $('#CountryConfirm').show();
			                            } else {
				                            $('#CountryConfirm').hide();
			                            }
		                            }
		                            $('#cat" + CountryConfirmCatId + @"').change(function() {
			                            displayCountryConfirm();
		                            });
		                            // Call after postback
		                            displayCountryConfirm();
	                            });
                            </script>";
            }
        }

        /// <summary>
        /// Fails only when the configured confirmation category is among the selected topics and
        /// the confirmation checkbox was not posted. An unchecked HTML checkbox sends nothing, so a
        /// missing form value means not checked.
        /// </summary>
        protected void CountryConfirm_ServerValidate(object source, ServerValidateEventArgs args)
        {
            args.IsValid = true;
            // Resets the row's class first, so error styling from an earlier request does not
            // remain after a passing check.
            rowCountryConfirm.Attributes.Add("class", "");

            if (!string.IsNullOrEmpty(CountryConfirmCatId))
            {
                // CatTopicID is comma-wrapped, for example ",12,15,", and splitting it with empty
                // entries removed gives "12" and "15".
                string[] selectedCategories = CatTopicID.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                if (selectedCategories.Contains(CountryConfirmCatId))
                {
                    if (string.IsNullOrEmpty(Request.Form[chkCountryConfirm.Name]))
                    {
                        args.IsValid = false;
                        rowCountryConfirm.Attributes.Add("class", "ErrorLine CountryConfirm");

                        if (IsValidationForEachField)
                        {
                            CountryConfirmValidation.CssClass = "ErrorMsg CountryConfirm";
                            CountryConfirmValidation.Display = ValidatorDisplay.Dynamic;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Order matters here: selection state is parsed before labels, captcha and the postal
        /// layout; visibility is set before mandatory markers; query defaults, categories and
        /// per-field validators come last. Each later step reads state set by an earlier one.
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            InitCountryConfirmScript();
            Contact = new Renmenex.Contact.Contact();
            CULanguage = new Language();
            CULanguages = new Languages();
            DBLabelling = new Renmenex.Contact.Labelling();
            CULabelling = new Field();
            Formfield = new Renmenex.Contact.Formfield();
            // Raw posted topic selection; GetCheckedValue then wraps it in commas and adds or
            // removes topics according to the posted language inputs.
            CatTopicID = Utility.GetFormRequest("CatTopicID", "");
            LangFormName = Utility.GetFormRequest("LangFormName", "");

            // Must run before PublicCategories receives the language map and before any validator
            // reads CatTopicID.
            GetCheckedValue();
            this.PublicCategories.LanguageCheckedList = languageCheckedList;

            // Replaces the parameterless labelling created above with one for the form language,
            // which every caption lookup below uses.
            DBLabelling = new Renmenex.Contact.Labelling(FormLang.ToString());
            CULabelling.LanguageCode = FormLang;

            ValLabelling = new ValidationLabelling(FormID, FormLang);
            Labelling();

            // Runs before setVisible, which appends rowCaptcha to the ordered rows only when the
            // captcha is active.
            __ActivateCaptcha();

            // Read before setVisible and setObligatoryFields, which both map PostalCode and City
            // to their "1" controls when this flag is set.
            _isPostalCitySeparated = getPostalCityStatus();

            setVisible();

            #region convert the query string property of this page.
            // The query string is split by hand so that each value passes through
            // ReplaceASCIICode. "?a=1&b" gives a="1" and b="", and for "x=a=b" only "a" is kept as
            // the value.
            string[] queryStringParts = Request.Url.Query.TrimStart('?').Split("&".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            this.QueryStringColection = new NameValueCollection(queryStringParts.Length);

            foreach (string qsPart in queryStringParts)
            {
                string[] parts = qsPart.Split("=".ToCharArray());
                QueryStringColection.Add(parts[0], parts.Length > 1 ? ReplaceASCIICode(parts[1]) : string.Empty);
            }

            // Assigning through the indexer replaces any query value of the same key, so a
            // non-empty posted field overrides the URL; empty posted fields leave the query value
            // in place.
            foreach (string keyName in Request.Form.AllKeys)
            {
                if (!string.IsNullOrEmpty(Request.Form[keyName]))
                {
                    this.QueryStringColection[keyName] = Request.Form[keyName];
                }
            }
            #endregion

            // Mandatory markers are applied after setVisible has set captions, because they append
            // the star to the caption text.
            setObligatoryFields();

            //set selected dropdown
            if (!Page.IsPostBack)
            {
                // On the first request only, a "category" parameter such as "3:1;5:" becomes the
                // pairs 3="1" and 5="" for the categories control, and only when the form-field
                // table has a short_name column.
                if (this.QueryStringColection["category"] != null
                    && Renmenex.Contact.Formfield.IsExistedColumnInFormField("short_name"))
                {
                    string categories = this.QueryStringColection["category"];
                    NameValueCollection queryStringForCategory = new NameValueCollection(3);

                    string[] parameters = categories.Split(";".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                    foreach (string keyvalue in parameters)
                    {
                        string[] parts = keyvalue.Split(":".ToCharArray());
                        queryStringForCategory.Add(parts[0], parts.Length > 1 ? parts[1] : string.Empty);
                    }
                    ((ObjCategories)ObjCategories1).CategoryColection = queryStringForCategory;
                }
            }
            else
            {
                ((ObjCategories)ObjCategories1).CategoryColection = null;
            }

            // Needs the bound language list from InitLists, because a hidden LanguageID field is
            // answered by preselecting FormLang in ddlLanguageID.
            setHiddenFields();

            // Passes the current selection to the categories control on every request, after
            // CatTopicID has been completed by GetCheckedValue.
            InitCategories();

            if (!Page.IsPostBack)
            {
                // Preselects the language list from the raw "ln" parameter on the first request.
                ddlLanguageID.SelectedValue = System.Convert.ToString(Request.QueryString["ln"]);
                // Reads the topics of categories flagged ToConfirm that are attached to this form
                // in the form language, with their visible, checked and mandatory flags. These
                // become the confirmation checkboxes that cv_ServerValidate checks.
                string sqlCategories = @"select NL_TOPICS.topics_id, NL_TOPICS.text, 
                                    NL_OBJ_CATEGORIES_TOPICS.visible,NL_OBJ_CATEGORIES_TOPICS.checked,NL_OBJ_CATEGORIES_TOPICS.mandatory,
                                    NL_CATEGORIES_TOPICS.categories_topics_id

                                    from NL_CATEGORIES_TOPICS

                                    inner join NL_TOPICS
                                    on NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id

                                    inner join NL_OBJ_CATEGORIES_TOPICS
                                    on NL_OBJ_CATEGORIES_TOPICS.fk_categories_topics_id = NL_CATEGORIES_TOPICS.categories_topics_id

                                    where (NL_CATEGORIES_TOPICS.categories_topics_id in (select NL_CATEGORIES_TOPICS.categories_topics_id 
	                                                                                    from NL_CATEGORIES_TOPICS INNER JOIN NL_CATEGORIES ON NL_CATEGORIES_TOPICS.fk_categories_id = NL_CATEGORIES.categories_id 	                                                                                    
                                                                                         WHERE ISNULL(NL_CATEGORIES.ToConfirm,0) = 1))
                                    and (NL_TOPICS.fk_language_id = @FormLang )
                                    and (NL_OBJ_CATEGORIES_TOPICS.fk_obj_id = @FormID )";

                SqlParameter[] sqlParams = new SqlParameter[]
                    {
                        new SqlParameter("FormLang", Renmenex.Utility.CUDBUtility.__EncodeValue(FormLang)),
                        new SqlParameter("FormID", Renmenex.Utility.CUDBUtility.__EncodeValue(FormID))
                    };

                // With no rows the repeater is hidden and has no items, so cv_ServerValidate finds
                // no confirmation checkboxes to require.
                DataSet DSCat = Renmenex.Contact.DB.GetDataset(sqlCategories, sqlParams);

                if (DSCat.Tables.Count > 0 && 0 < DSCat.Tables[0].Rows.Count)
                {
                    CategoryRepeater.DataSource = DSCat;
                    CategoryRepeater.DataBind();
                }
                else
                {
                    CategoryRepeater.Visible = false;
                }

                #region temporary code
                // Query-string defaults fill visible and hidden fields only on the first request,
                // so they never overwrite what the user typed before a postback.
                SetDefaultValue(DSVisibleFields);
                SetDefaultValue(DSHiddenFields);
                #endregion
            }

            // Publishes this control's ClientID to the page as the script variable _mClientId.
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("<script language=\"javascript\" type=\"text/javascript\">");
            sb.Append("   var _mClientId = '");
            sb.Append(ClientID);
            sb.AppendLine("';");
            sb.AppendLine("</script>");
            sb.AppendLine("");
            Literal literal = new Literal();
            literal.Text = sb.ToString();
            phJavaScript.Controls.Add(literal);

            literal.Text = _mDebugInfo;
            phJavaScript.Controls.Add(literal);

            // Runs last, after the rows have been arranged and the standard validators configured,
            // because it hides the standard required validators and inserts its own into the row
            // controls.
            SetupValidationForEachField(FormID);
        }

        #region ASP.NET events
        /// <summary>
        /// Tells whether a category-topic id is in CatSaveMandatoryFormField. That array is null
        /// until InitMandatoryValues has run, which cv_ServerValidate ensures before calling
        /// ValidateCategoryTopics.
        /// </summary>
        private bool IsMandatory(string strCatTopicID)
        {
            return Array.IndexOf(CatSaveMandatoryFormField, strCatTopicID) >= 0;
        }

        private void ValidateCategoryTopics()
        {
            // Each control is looked up by ID and may be missing, so every later use is
            // null-guarded.
            RequiredFieldValidator rfvSalutationID = (RequiredFieldValidator)this.FindControl("rfvSalutationID");
            RequiredFieldValidator rfvSurName = (RequiredFieldValidator)this.FindControl("rfvSurName");
            RequiredFieldValidator rfvFirstName = (RequiredFieldValidator)this.FindControl("rfvFirstName");
            RequiredFieldValidator rfvAddress1 = (RequiredFieldValidator)this.FindControl("rfvAddress1");
            RangeValidator rvaCountryCode = (RangeValidator)this.FindControl("rvaCountryCode");
            RequiredFieldValidator rfvPostalCode = (RequiredFieldValidator)this.FindControl("rfvPostalCode");
            RequiredFieldValidator rfvCity = (RequiredFieldValidator)this.FindControl("rfvCity");

            TextBox txbSurName = (TextBox)this.FindControl("txbSurName");
            TextBox txbFirstName = (TextBox)this.FindControl("txbFirstName");
            TextBox txbAddress1 = (TextBox)this.FindControl("txbAddress1");
            TextBox txbCountryCode = (TextBox)this.FindControl("txbCountryCode");
            TextBox txbPostalCode = (TextBox)this.FindControl("txbPostalCode");
            TextBox txbCity = (TextBox)this.FindControl("txbCity");

            // In the separated layout the postal code and city checks move to the "1" validators
            // and text boxes.
            if (_isPostalCitySeparated)
            {
                rfvPostalCode = (RequiredFieldValidator)this.FindControl("rfvPostalCode1");
                txbPostalCode = (TextBox)this.FindControl("txbPostalCode1");
                rfvCity = (RequiredFieldValidator)this.FindControl("rfvCity1");
                txbCity = (TextBox)this.FindControl("txbCity1");
            }

            // default
            if (txbSurName != null) txbSurName.CssClass = "";
            // Styles are reset to their neutral classes before required styling is reapplied, so a
            // field that stops being required loses its highlight.
            if (txbFirstName != null) txbFirstName.CssClass = "";
            if (txbAddress1 != null) txbAddress1.CssClass = "";
            if (txbCountryCode != null) txbCountryCode.CssClass = "";
            if (txbPostalCode != null)
            {
                // The combined row uses the width classes "Small" and "Middle", the separated rows
                // use no class.
                if (_isPostalCitySeparated) txbPostalCode.CssClass = "";
                else txbPostalCode.CssClass = "Small";
            }
            if (txbCity != null)
            {
                if (_isPostalCitySeparated) txbCity.CssClass = "";
                else txbCity.CssClass = "Middle";
            }

            // A single mandatory topic is enough: with CatTopicID ",4,9," and "9" in
            // CatSaveMandatoryFormField, requireMandatory becomes true.
            string[] selectedCategories = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
            bool requireMandatory = false;
            foreach (string catTopicId in selectedCategories)
            {
                if (IsMandatory(catTopicId))
                {
                    requireMandatory = true;
                    break;
                }
            }

            if (requireMandatory)
            {
                // In flexible mode FieldIsRequired limits this to fields listed for the selected
                // topics; otherwise every field below becomes required.
                if (rfvSalutationID != null && FieldIsRequired("SalutationID"))
                {
                    // The caption star is added only when the validator was still disabled, since
                    // an enabled one means setObligatoryFields already marked the caption.
                    if (rfvSalutationID.Enabled == false)
                    {
                        Literal lblSalutationID = (Literal)this.FindControl("lblSalutationID");
                        if (lblSalutationID != null) lblSalutationID.Text += "<span class=\"validation\">*</span>";
                    }

                    rfvSalutationID.Enabled = true;
                    // Caption text with its star removed becomes the summary message; Text is
                    // emptied so nothing shows beside the field.
                    rfvSalutationID.ErrorMessage = DBLabelling.GetString("SalutationID").Replace("*", "");
                    rfvSalutationID.Text = "";

                    // Adds a per-field validator to the row when per-field validation is
                    // configured; otherwise it does nothing.
                    AddFlexibleValidator("SalutationID");
                }

                if (rfvSurName != null && FieldIsRequired("SurName"))
                {
                    if (rfvSurName.Enabled == false)
                    {
                        Literal lblSurName = (Literal)this.FindControl("lblSurName");
                        if (lblSurName != null) lblSurName.Text += "<span class=\"validation\">*</span>";
                        if (txbSurName != null) txbSurName.CssClass = "validation";
                    }

                    rfvSurName.Enabled = true;
                    rfvSurName.ErrorMessage = DBLabelling.GetString("SurName").Replace("*", "");
                    rfvSurName.CssClass = "validation";
                    rfvSurName.ToolTip = DBLabelling.GetString("SurName").Replace("*", "") + Required;
                    rfvSurName.Text = "";

                    if (txbSurName != null) txbSurName.CssClass = "validation";
                    AddFlexibleValidator("SurName");
                }

                if (rfvFirstName != null && FieldIsRequired("FirstName"))
                {
                    if (rfvFirstName.Enabled == false)
                    {
                        Literal lblFirstName = (Literal)this.FindControl("lblFirstName");
                        if (lblFirstName != null) lblFirstName.Text += "<span class=\"validation\">*</span>";
                        if (txbFirstName != null) txbFirstName.CssClass = "validation";
                    }

                    rfvFirstName.Enabled = true;
                    rfvFirstName.ErrorMessage = DBLabelling.GetString("FirstName").Replace("*", "");
                    rfvFirstName.CssClass = "validation";
                    rfvFirstName.ToolTip = DBLabelling.GetString("FirstName").Replace("*", "") + Required;
                    rfvFirstName.Text = "";

                    if (txbFirstName != null) txbFirstName.CssClass = "validation";
                    AddFlexibleValidator("FirstName");
                }

                if (rfvAddress1 != null && FieldIsRequired("Address1"))
                {
                    if (rfvAddress1.Enabled == false)
                    {
                        Literal lblAddress1 = (Literal)this.FindControl("lblAddress1");
                        if (lblAddress1 != null)
                        {
                            lblAddress1.Text += "<span class=\"validation\">*</span>";
                        }
                        if (txbAddress1 != null) txbAddress1.CssClass = "validation";
                    }

                    rfvAddress1.Enabled = true;
                    rfvAddress1.ErrorMessage = DBLabelling.GetString("Address1").Replace("*", "");
                    rfvAddress1.CssClass = "validation";
                    rfvAddress1.ToolTip = DBLabelling.GetString("Address1").Replace("*", "") + Required;
                    rfvAddress1.Text = "";

                    if (txbAddress1 != null) txbAddress1.CssClass = "validation";
                    AddFlexibleValidator("Address1");
                }

                if (rvaCountryCode != null && FieldIsRequired("CountryCode"))
                {
                    if (rvaCountryCode.Enabled == false)
                    {
                        Literal lblCountryCode = (Literal)this.FindControl("lblCountryCode");
                        if (lblCountryCode != null) lblCountryCode.Text += "<span class=\"validation\">*</span>";
                        if (txbCountryCode != null) txbCountryCode.CssClass = "validation";
                    }

                    rvaCountryCode.Enabled = true;
                    rvaCountryCode.ErrorMessage = DBLabelling.GetString("CountryCode").Replace("*", "");
                    rvaCountryCode.CssClass = "validation";
                    rvaCountryCode.ToolTip = DBLabelling.GetString("CountryCode").Replace("*", "") + Required;
                    rvaCountryCode.Text = "";

                    if (txbCountryCode != null) txbCountryCode.CssClass = "validation";
                    AddFlexibleValidator("CountryCode");
                }

                if (rfvPostalCode != null && FieldIsRequired("PostalCode"))
                {
                    if (rfvPostalCode.Enabled == false)
                    {
                        Literal lblPostalCode = (Literal)this.FindControl("lblPostalCode");
                        if (lblPostalCode != null) lblPostalCode.Text += "<span class=\"validation\">*</span>";
                        if (txbPostalCode != null)
                        {
                            if (_isPostalCitySeparated) txbPostalCode.CssClass = "validation";
                            else txbPostalCode.CssClass = "SmallValidation";
                        }
                    }

                    rfvPostalCode.Enabled = true;
                    rfvPostalCode.ErrorMessage = DBLabelling.GetString("PostalCode").Replace("*", "");
                    rfvPostalCode.ToolTip = DBLabelling.GetString("PostalCode").Replace("*", "") + Required;
                    rfvPostalCode.Text = "";

                    // Postal code and city use the combined-row classes "SmallValidation" and
                    // "MiddleValidation" unless the separated layout is on.
                    if (_isPostalCitySeparated) rfvPostalCode.CssClass = "validation";
                    else rfvPostalCode.CssClass = "SmallValidation";
                    AddFlexibleValidator("PostalCode");
                }

                if (rfvCity != null && FieldIsRequired("City"))
                {
                    if (rfvCity.Enabled == false)
                    {
                        Literal lblCity = (Literal)this.FindControl("lblCity");
                        if (lblCity != null) lblCity.Text += "<span class=\"validation\">*</span>";
                        if (txbCity != null)
                        {
                            if (_isPostalCitySeparated) txbCity.CssClass = "validation";
                            else txbCity.CssClass = "MiddleValidation";
                        }
                    }

                    rfvCity.Enabled = true;
                    rfvCity.ErrorMessage = DBLabelling.GetString("City").Replace("*", "");
                    rfvCity.ToolTip = DBLabelling.GetString("City").Replace("*", "") + Required;
                    rfvCity.Text = "";

                    if (_isPostalCitySeparated) rfvCity.CssClass = "validation";
                    else rfvCity.CssClass = "MiddleValidation";

                    AddFlexibleValidator("City");
                }
            }
            else
            {
                // No selected topic makes fields mandatory, so the form's normal obligatory
                // settings are applied again.
                setObligatoryFields();
            }

            // The validators are validated explicitly because this runs inside a custom
            // validator's server check, and their results must count in the same request's
            // Page.IsValid.
            if (rfvSalutationID != null) rfvSalutationID.Validate();
            if (rfvSurName != null) rfvSurName.Validate();
            if (rfvFirstName != null) rfvFirstName.Validate();
            if (rfvAddress1 != null) rfvAddress1.Validate();
            if (rvaCountryCode != null) rvaCountryCode.Validate();
            if (rfvPostalCode != null) rfvPostalCode.Validate();
            if (rfvCity != null) rfvCity.Validate();
        } //ValidateCategoryTopics method

        /// <summary>
        /// Does two jobs: enforces topic-dependent mandatory fields through ValidateCategoryTopics
        /// and requires every mandatory confirmation checkbox of CategoryRepeater to be checked.
        /// </summary>
        protected void cv_ServerValidate(object source, ServerValidateEventArgs args)
        {
            // Fills CatSaveMandatoryFormField, and in flexible mode MandatoryFormFields, before
            // either is read.
            InitMandatoryValues();

            // An empty array or a first entry of "-1" skips the topic-dependent checks.
            if (CatSaveMandatoryFormField.Length != 0 && CatSaveMandatoryFormField[0] != "-1")
            {
                ValidateCategoryTopics();
            }

            bool IsValid = true;
            // The hidden "hdnMandatory" value carries the flag set during data binding; hidden
            // rows were set to "false" there and can never fail this check.
            foreach (RepeaterItem item in CategoryRepeater.Items)
            {
                CheckBox cb = (CheckBox)item.FindControl("cb");
                HiddenField hdnMandatory = (HiddenField)item.FindControl("hdnMandatory");

                if (cb != null && hdnMandatory != null)
                {
                    if ("true" == hdnMandatory.Value.ToLower())
                    {
                        if (!cb.Checked) IsValid = false;
                    }
                }
            }

            args.IsValid = IsValid;
        }

        /// <summary>
        /// Binds one confirmation row: caption text, an onclick call checkedChange(this, id)
        /// carrying the topic id, the default checked state, the mandatory marker and the topic id
        /// in a hidden field.
        /// </summary>
        protected void CategoryRepeater_ItemDataBound(object source, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType == ListItemType.AlternatingItem || e.Item.ItemType == ListItemType.Item)
            {
                CheckBox cb = (CheckBox)e.Item.FindControl("cb");
                Label mandatoryLabel = (Label)e.Item.FindControl("lblMandatory");
                Label lb = (Label)e.Item.FindControl("lbl");
                HiddenField mandatory = (HiddenField)e.Item.FindControl("hdnMandatory");
                HiddenField catTopicId = (HiddenField)e.Item.FindControl("hdnCatTopicId");
                if (cb != null && lb != null && mandatory != null && catTopicId != null)
                {
                    DataRowView dr = (DataRowView)e.Item.DataItem;
                    lb.Text = dr["text"].ToString();

                    String catTopicID = dr["categories_topics_id"].ToString();
                    cb.Attributes.Add("onclick", String.Format("checkedChange(this, '{0}')", catTopicID));

                    // Bit columns can arrive as "1" or as "True"; comparing the lowered text with
                    // "true" accepts both.
                    if ("1" == dr["checked"].ToString() || "true" == dr["checked"].ToString().ToLower()) cb.Checked = true;
                    else cb.Checked = false;

                    if ("1" == dr["mandatory"].ToString() || "true" == dr["mandatory"].ToString().ToLower())
                    {
                        mandatory.Value = "true";
                        mandatoryLabel.Visible = true;
                    }
                    else
                    {
                        mandatory.Value = "false";
                        mandatoryLabel.Visible = false;
                    }

                    // A row marked invisible hides checkbox and caption and is forced to not
                    // mandatory, so cv_ServerValidate cannot fail on a box the user cannot see.
                    if ("0" == dr["visible"].ToString() || "false" == dr["visible"].ToString().ToLower())
                    {
                        cb.Visible = false;
                        lb.Visible = false;
                        mandatory.Value = "false";
                    }

                    catTopicId.Value = dr["categories_topics_id"].ToString();
                }
            }
        }

        /// <summary>
        /// First step of butSave_Click. It acts only when both password validators exist and the
        /// password box and check validator are visible, and it reports, in this order, an empty
        /// password, an empty repeat, or a mismatch and a too-short password.
        /// </summary>
        private void __PasswordConfirmation()
        {
            int TmpTargetLength = 0;
            // Minimum length comes from the form setting passwordLength; an unparsable or missing
            // value leaves 0, which makes the length check never fail.
            int.TryParse(Formfield.getSettingByKey(FormID, "passwordLength"), out TmpTargetLength);

            RequiredFieldValidator rfvPassword = (RequiredFieldValidator)this.FindControl("rfvPassword");
            RequiredFieldValidator rfvPasswordCheck = (RequiredFieldValidator)this.FindControl("rfvPasswordCheck");
            TextBox txbPassword = (TextBox)this.FindControl("txbPassword");
            TextBox txbPasswordCheck = (TextBox)this.FindControl("txbPasswordCheck");

            if ((rfvPassword != null) && (rfvPasswordCheck != null) && txbPassword.Visible && rfvPasswordCheck.Visible)
            {
                //
                // Pruefen, ob beide Passwoerter eingegeben wurden
                //
                if (txbPassword.Text.Trim().Length == 0)
                {
                    // Setting IsValid to false on the validator itself makes Page.IsValid false
                    // for this request without running the validator again.
                    rfvPassword.IsValid = false;
                    rfvPassword.Enabled = true;
                    rfvPassword.ErrorMessage = DBLabelling.GetString("Password").Replace("*", "");
                    rfvPassword.CssClass = "validation";
                    rfvPassword.ToolTip = rfvPassword.ErrorMessage + Required;
                    rfvPassword.ForeColor = System.Drawing.Color.Empty;
                    txbPassword.CssClass = "validation";
                }
                else
                {
                    if (txbPasswordCheck.Text.Trim().Length == 0)
                    {
                        rfvPasswordCheck.IsValid = false;
                        rfvPasswordCheck.Enabled = true;
                        rfvPasswordCheck.ErrorMessage = DBLabelling.GetString("PasswordCheck").Replace("*", "");
                        rfvPasswordCheck.CssClass = "validation";
                        rfvPasswordCheck.ToolTip = rfvPasswordCheck.ErrorMessage + Required;
                        rfvPasswordCheck.ForeColor = System.Drawing.Color.Empty;
                        txbPasswordCheck.CssClass = "validation";
                    }
                    else
                    {
                        Container CUContainer = new Container();
                        CUContainer.LanguageCode = FormLang;
                        // Advice texts for mismatch and length come from the form's B container in
                        // the form language.
                        CUContainer.LoadByName("nl_registration_B_" + FormID.ToString());
                        string errorMessage = string.Empty;
                        bool isError = false;
                        if (txbPassword.Text != txbPasswordCheck.Text)
                        {
                            if (!CUContainer.Fields["AdvicePasswordConfirmation"].Value.Equals(""))
                            {
                                // The message starts by closing the current list item and opening
                                // a new one, so when the summary renders a bullet list each advice
                                // appears as its own item. The mismatch advice is added only when
                                // its text is configured.
                                errorMessage = "</li><li id=\"AdvicePasswordConfirmation\">" + CUContainer.Fields["AdvicePasswordConfirmation"].Value;
                                isError = true;
                            }
                        }

                        if (txbPassword.Text.Length < TmpTargetLength)
                        {
                            // "[value]" is replaced by the required length, so a minimum of 8 and
                            // the password "abc" produce the length advice with 8 in it. Both
                            // advices can appear together.
                            errorMessage = errorMessage + "</li><li>" + CUContainer.Fields["AdvicePasswordLength"].Value.Replace("[value]", TmpTargetLength.ToString());
                            isError = true;
                        }

                        if (isError)
                        {
                            rfvPasswordCheck.IsValid = false;
                            rfvPasswordCheck.Enabled = true;
                            rfvPasswordCheck.ErrorMessage = errorMessage;
                            rfvPasswordCheck.CssClass = "validation";
                            rfvPasswordCheck.ToolTip = rfvPasswordCheck.ErrorMessage + Required;
                            rfvPasswordCheck.ForeColor = System.Drawing.Color.Empty;
                            txbPassword.CssClass = "validation";
                            txbPasswordCheck.CssClass = "validation";
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Checks the captcha entry when the row is visible. A posted hdCaptchaUniquekey selects
        /// the stored captcha by key; without it the text must equal the session value
        /// "CUCaptchaText". The comparison is exact and case-sensitive, and a failure empties the
        /// box so the user must type again.
        /// </summary>
        private void __CheckCaptcha()
        {
            CULabelling = new Field();
            CULabelling.LanguageCode = FormLang;
            // Loads the profile-link container into the shared CULabelling, replacing whatever it
            // held, to read the captcha messages.
            CULabelling.LoadByName("nl_ProfilLink_B_" + FormID);

            RequiredFieldValidator rfvCaptcha = (RequiredFieldValidator)this.FindControl("rfvCaptcha");
            TextBox txbCaptcha = (TextBox)this.FindControl("txbCaptcha");

            rfvCaptcha.Enabled = true;
            rfvCaptcha.CssClass = "validation";
            rfvCaptcha.ToolTip = rfvCaptcha.ErrorMessage + CULabelling.Fields["AdviceToolTipLabel"].Value;
            rfvCaptcha.ErrorMessage = CULabelling.Fields["AdviceCaptchaLabel"].Value.Replace("*", "");
            if (rowCaptcha.Visible && rfvCaptcha != null) rfvCaptcha.Validate();

            if (rowCaptcha.Visible)
            {
                if (!string.IsNullOrEmpty(Request.Form["hdCaptchaUniquekey"]))
                {
                    string captchaKey = Request.Form["hdCaptchaUniquekey"];
                    bool isValid = txbCaptcha.Text == UtilCaptcha.GetCaptcha(captchaKey);
                    if (!isValid)
                    {
                        rfvCaptcha.IsValid = false;
                        txbCaptcha.Text = string.Empty;
                    }
                }
                else
                {
                    if (Session["CUCaptchaText"] == null || !txbCaptcha.Text.Equals(Session["CUCaptchaText"].ToString()))
                    {
                        rfvCaptcha.IsValid = false;
                        txbCaptcha.Text = string.Empty;
                    }
                }
            }
        }

        /// <summary>
        /// The captcha is active only when the form container's Captcha field is exactly "1"; any
        /// other value hides the row.
        /// </summary>
        private void __ActivateCaptcha()
        {
            Container CUContainer = new Container();
            CUContainer.LanguageCode = FormLang;
            CUContainer.LoadByName("nl_registration_B_" + FormID.ToString());
            if (CUContainer.Fields["Captcha"].Value == "1")
            {
                rowCaptcha.Visible = true;
                _isCaptchaActivated = true;
            }
            else
            {
                rowCaptcha.Visible = false;
                _isCaptchaActivated = false;
            }
        }

        /// <summary>
        /// Any non-empty isPostalLocationSeparate value means separated postal code and city; an
        /// empty value or any exception during the lookup means the combined row.
        /// </summary>
        private bool getPostalCityStatus()
        {
            Container CUContainer = new Container();
            CUContainer.LanguageCode = FormLang;
            CUContainer.LoadByName("nl_registration_B_" + FormID.ToString());
            try
            {
                if (CUContainer.Fields["isPostalLocationSeparate"].Value != "")
                {
                    return true;
                }
                return false;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Save handler. After the password, optional-field and captcha checks it either saves or,
        /// when the page is invalid, marks the failing rows. Saving looks up the contact by email,
        /// creates or updates it according to its stored status, stores subscriptions, sets mail
        /// flags and finally sends the mails and redirects or refreshes the advisor view.
        /// </summary>
        protected void butSave_Click(object sender, System.EventArgs e)
        {
            __PasswordConfirmation();

            // Enables or disables the validators of the collapsed optional area before
            // Page.IsValid is read below.
            CheckOptionallyCollapsedStatus();

            if (Page.IsValid)
            {
                // The captcha is checked only when everything else passed; on failure the captcha
                // box is emptied instead so a fresh value must be typed.
                if (_isCaptchaActivated) __CheckCaptcha();
            }
            else
            {
                txbCaptcha.Text = "";
            }

            // Checked again because __CheckCaptcha can mark its validator invalid.
            if (Page.IsValid)
            {
                // Opt-in mode of the form. "2" keeps contacts pending with unconfirmed
                // subscriptions, "1" sends the "E" welcome newsletter to new contacts, and "0"
                // suppresses the registration mail further down.
                string regMode = this.Address.GetOptInMode(FormID);
                // "0" is treated as no stored contact with this email, which selects the
                // new-registration path.
                string contactID = this.Address.GetContactID(txbEmail.Text);
                // In advisor mode the contact found by the search is updated even when the email
                // field was changed; the valid branch then writes the new email onto it.
                if (EnableEmailSearch && hdSelectedEmail.Value != "")
                {
                    contactID = this.Address.GetContactID(hdSelectedEmail.Value);
                }

                // These flags collect, across the status branches, which mails are sent after
                // saving.
                CurrentTopicCategoryIdList = "";
                bool IsSendRegMail = true;
                bool IsNewContact = true;
                bool IsSendNotificationMailPerTopic = true;
                bool IsSendNotificationMail = false;

                //post settup notify
                bool SendRegNewsletterEmail = false;
                bool SendRegGlobalEmail = false;

                MailLabelling = new Renmenex.Contact.Labelling(FormLang.ToString());

                // Query-string defaults are applied to hidden fields again so their controls hold
                // those values when the contact is built from the form.
                SetDefaultValue(DSHiddenFields);

                //register
                if (contactID == "0")
                {
                    // A new contact gets every form field through setContact, is saved, and Search
                    // is called before SetCategories, which throws when the contact has no
                    // ContactID and change-request approval is off.
                    this.setContact();
                    this.Contact.Save(UseChangeRequestApproval);

                    this.Contact.Search();
                    SetCategories(regMode);
                    IsSendRegMail = true;

                    if (regMode == "1")
                    {
                        SendRegNewsletterEmail = true;
                    }
                }
                else
                {
                    // The stored record is loaded with existing values protected; the topics it
                    // already has are captured before any change, so per-topic notifications can
                    // be limited to newly added topics.
                    this.Contact.NotOverwriteExistValue = true;
                    this.Contact.Load(contactID);
                    CurrentTopicCategoryIdList = getSubscribedCatTopicList(contactID);
                    switch (this.Contact.ContactStatus)
                    {
                        // Pending contact: status follows the opt-in mode, subscriptions are
                        // stored with enrolment dates refreshed, and unselected topics are
                        // removed. Mode "2" deletes them and resends the registration mail; other
                        // modes only uncheck them and send the notification and the "G" welcome
                        // newsletter.
                        case "2": //Pending
                            SetContactStatus(Contact, regMode);
                            this.UpdateRequiredOnly();
                            this.Contact.Update(UseChangeRequestApproval);
                            SubscribeCategories(regMode, this.Contact.ContactID, FormLabel, true);
                            UpdateEnrolmentDateOfSubscribedItems(this.Contact.ContactID);

                            if (regMode == "2")
                            {
                                IsSendRegMail = true;
                                UnsubscribeCategories(true);
                            }
                            else
                            {
                                IsSendNotificationMail = true;
                                UnsubscribeCategories(false);

                                //for notification
                                SendRegGlobalEmail = true;
                            }

                            IsNewContact = false;
                            break;
                        // Valid contact: fields are updated per the overwrite rules and mails go
                        // out in the contact's own language. Advisor mode saves all topics through
                        // a stored procedure and skips per-topic notices; otherwise topics are
                        // saved as subscribed and a notification mail is sent.
                        case "3": // Valid
                            UpdateRequiredOnly();

                            if (EnableEmailSearch)
                            {
                                this.Contact.Email = txbEmail.Text;
                                hdSelectedEmail.Value = txbEmail.Text;
                            }

                            this.Contact.Update(UseChangeRequestApproval, true, EnableEmailSearch);

                            sendMailLang = Contact.LanguageID;
                            if (EnableEmailSearch)
                            {
                                IsSendNotificationMailPerTopic = false;
                                NLRegInternalSubscribeUnsubscribe(contactID, CatTopicID, FormLabel);
                            }
                            else
                            {
                                SetCategories("0");
                            }
                            IsSendNotificationMail = EnableEmailSearch ? false : true;
                            IsNewContact = false;
                            IsSendRegMail = false;
                            SendRegGlobalEmail = true;
                            break;
                        // Opt-in status: status follows the opt-in mode and subscriptions are
                        // stored without touching enrolment dates. The mail flags keep their
                        // defaults, so the registration mail and the new-user notification are
                        // still sent.
                        case "1"://Opt-IN
                            SetContactStatus(Contact, regMode);
                            UpdateRequiredOnly();
                            Contact.Update(UseChangeRequestApproval);

                            SubscribeCategories(regMode, Contact.ContactID, FormLabel, false);
                            UnsubscribeCategories(false);
                            break;
                        // Same steps as the opt-in branch, except that Update is called without
                        // the change-request flag.
                        case "9":
                            SetContactStatus(Contact, regMode);
                            UpdateRequiredOnly();
                            Contact.Update();

                            SubscribeCategories(regMode, Contact.ContactID, FormLabel, false);

                            UnsubscribeCategories(false);
                            break;
                        // A fresh contact object replaces the loaded one and is saved from the
                        // form like a new registration, without the "E" welcome newsletter.
                        case "99":
                            Contact = new Renmenex.Contact.Contact();
                            setContact();
                            Contact.Save(UseChangeRequestApproval);

                            Contact.Search();
                            SetCategories(regMode);
                            IsSendRegMail = true;
                            break;
                        // Topic-pending contact: switched to valid, updated, its selection stored
                        // as subscribed, and a notification mail sent in the contact's language.
                        case "10": //topic pending
                            //convert from pending state to valid state
                            Contact.ContactStatus = "3";
                            UpdateRequiredOnly();

                            //notification should send to contact language if it is exists 
                            sendMailLang = Contact.LanguageID;

                            Contact.Update(UseChangeRequestApproval);
                            SubscribeCategories("0", Contact.ContactID, FormLabel, false);
                            IsSendNotificationMail = true;
                            IsNewContact = false;
                            IsSendRegMail = false;
                            SendRegGlobalEmail = true;
                            break;
                        // Only the status and fields are updated; subscriptions are left
                        // unchanged.
                        case "90":
                            SetContactStatus(Contact, regMode);
                            UpdateRequiredOnly();
                            Contact.Update(UseChangeRequestApproval);
                            IsNewContact = false;
                            break;
                        // Any other status writes nothing, yet the default flags still send the
                        // registration mail and the new-user notification.
                        default:
                            break;
                    }
                }

                // Collects the topics newly chosen in this post from the categories control's
                // visible rows, skipping pre-checked ones. Plain rows match CatTopicID;
                // individual-language rows match when their language is among the posted ones, so
                // row 12 with language 2 and languageCheckedList["12"] = "1,2" is taken because
                // ",1,2," contains ",2,".
                SubscribedTable = ((ObjCategories)ObjCategories1).CurrentVisibleCatTopic.Clone();
                foreach (DataRow dr in ((ObjCategories)ObjCategories1).CurrentVisibleCatTopic.Rows)
                {
                    if (dr["individuallanguage"].ToString().Equals("false", StringComparison.OrdinalIgnoreCase))
                    {
                        // checked
                        if (!dr["checked"].ToString().Equals("true", StringComparison.OrdinalIgnoreCase))
                        {
                            if (CatTopicID.IndexOf("," + dr["categories_topics_id"].ToString() + ",") >= 0)
                                SubscribedTable.ImportRow(dr);
                        }
                    }
                    else
                    {
                        if (!dr["checked"].ToString().Equals("true", StringComparison.OrdinalIgnoreCase))
                        {
                            if (languageCheckedList.ContainsKey(dr["categories_topics_id"].ToString()))
                            {
                                string languageListInCatTopic = "," + languageCheckedList[dr["categories_topics_id"].ToString()] + ",";
                                if (languageListInCatTopic.IndexOf("," + dr["languageid"].ToString() + ",") >= 0)
                                    SubscribedTable.ImportRow(dr);
                            }
                        }
                    }
                }

                //temporary hardcode
                if (regMode == "0")
                {
                    //off confirm email
                    IsSendRegMail = false;
                }

                // Welcome newsletters of kind "E" for new registrations in mode "1" and "G" for
                // the pending and valid branches. int.Parse throws if ContactID, FormLabel or
                // LanguageID are not numeric.
                if (SendRegNewsletterEmail)
                {
                    UtilCommon.CheckAndSendWelcomeNewsletter(int.Parse(this.Contact.ContactID), int.Parse(FormLabel), int.Parse(this.Contact.LanguageID), "E");
                }

                if (SendRegGlobalEmail)
                {
                    UtilCommon.CheckAndSendWelcomeNewsletter(int.Parse(this.Contact.ContactID), int.Parse(FormLabel), int.Parse(this.Contact.LanguageID), "G");
                }

                if (IsSendRegMail) BuildEmail("nl_registration_E_" + FormLabel, false);
                if (IsSendNotificationMail)
                {
                    // Rebuilds shadowContact from the form input before the notification mail is
                    // composed.
                    TmpUpdateContact();
                    BuildNotificationMail("nl_registration_G_" + FormLabel, false);
                }
                if (IsNewContact) BuildNewUserNotification("nl_registration_H_" + FormLabel, false);
                if (IsSendNotificationMailPerTopic)
                {
                    // Existing subscriptions are removed from SubscribedTable: with "4,9" already
                    // subscribed and rows 4 and 12 selected, only 12 remains. For a new contact
                    // the list is empty, so nothing is removed.
                    NewOnlySubscribedTable = SubscribedTable.Clone();
                    NewOnlySubscribedTable.Rows.Clear();

                    List<string> strList = new List<string>(CurrentTopicCategoryIdList.Split(new char[] { ',' }));

                    foreach (DataRow dr in SubscribedTable.Rows)
                    {
                        if (!strList.Contains(dr["categories_topics_id"].ToString()))
                        {
                            NewOnlySubscribedTable.ImportRow(dr);
                        }
                    }
                    BuildNotificationPerTopic("nl_registration_I_" + FormLabel);
                }

                if (!EnableEmailSearch)
                {
                    // Outside advisor mode the page reloads with "&p=2" appended to the full
                    // current URL, which ends this response.
                    Response.Redirect(Request.Url.AbsoluteUri + "&p=2");
                }
                else
                {
                    //retrieve selected Category after save
                    ((ObjCategories)ObjCategories1).CatTopicsID = CatTopicID;
                    ((ObjCategories)ObjCategories1).ContactID = contactID;
                    ((ObjCategories)ObjCategories1).FormLabel = FormLabel;
                    ((ObjCategories)ObjCategories1).FormLang = FormLang;
                    // Reads "Disabled" from whichever container CULabelling holds at this point.
                    if (CULabelling.Fields["Disabled"].Value != string.Empty)
                    {
                        ((ObjCategories)ObjCategories1).DisabledChecked = true;
                    }
                    if (EnableEmailSearch) ((ObjCategories)ObjCategories1).ForNlRegInternal = true;
                    ((ObjCategories)ObjCategories1).InitCategories();

                    Container container = new Container();
                    container.LoadByName("customeradvisor_k_" + FormLabel);

                    // When the advisor container asks to clear the form after saving, only the
                    // reset success message remains and the search and form sections are hidden.
                    if (container.Fields["advisor_clearformaftersave"].Value == "1")
                    {
                        titleSaveSuccessReset.Visible = true;
                        titleSaveSuccess.Visible = false;
                        cEmailSearch.Visible = false;
                        cContentLeft.Visible = false;
                        cContentRight.Visible = false;
                    }
                    else
                    {
                        titleSaveSuccess.Visible = true;
                        titleSaveSuccessReset.Visible = false;
                    }
                    titleSaveUnSuccess.Visible = false;
                }
            }
            else
            {
                // Marks the row of each failing input with "ErrorLine" plus the field name. The
                // row ID is "row" plus the validated control ID without its three-letter prefix,
                // so "txbSurName" maps to "rowSurName".
                ValidatorCollection allValidators = this.Page.GetValidators("");
                List<string> foundInvalidators = new List<string>();
                foreach (BaseValidator validator in allValidators)
                {
                    try
                    {
                        if (validator.ControlToValidate.Length > 3)
                        {
                            string controlToValidate = validator.ControlToValidate.Substring(3);
                            string rowControlToValidate = "row" + controlToValidate;
                            HtmlGenericControl controlRow = this.FindControl(rowControlToValidate) as HtmlGenericControl;
                            if (controlRow != null)
                            {
                                // foundInvalidators keeps a row marked when a later validator of
                                // the same control passes, so one failure is not wiped out by a
                                // sibling validator.
                                if ((validator.Enabled && !validator.IsValid) || foundInvalidators.Contains(validator.ControlToValidate))
                                {
                                    controlRow.Attributes.Add("class", "ErrorLine " + controlToValidate);

                                    if (!foundInvalidators.Contains(validator.ControlToValidate))
                                    {
                                        foundInvalidators.Add(validator.ControlToValidate);
                                    }
                                }
                                else
                                {
                                    controlRow.Attributes.Add("class", "");
                                }
                            }
                        }
                    }

                    catch (Exception)
                    { }
                }

                if (!EnableEmailSearch)
                {
                    titleSaveUnSuccess.Visible = true;
                    titleSaveSuccess.Visible = false;
                }
            }
        }

        /// <summary>
        /// Passes the form id, language, current selection and advisor flag to the categories
        /// control and lets it rebuild its list; no contact is given here.
        /// </summary>
        protected void InitCategories()
        {
            ((ObjCategories)ObjCategories1).ContactID = "";
            ((ObjCategories)ObjCategories1).FormLabel = FormID.ToString();
            ((ObjCategories)ObjCategories1).FormLang = FormLang;
            ((ObjCategories)ObjCategories1).CatTopicsID = CatTopicID;
            ((ObjCategories)ObjCategories1).ForNlRegInternal = EnableEmailSearch;

            ((ObjCategories)ObjCategories1).InitCategories();
        }

        /// <summary>
        /// Two checks run in order and the second only when the first passed, both against the form
        /// id held in FormLabel and the current CatTopicID. On failure the CategoriesRequired
        /// literal gets a marker text; on success it is cleared.
        /// </summary>
        protected void CategoriesValidation_ServerValidate(object source, ServerValidateEventArgs args)
        {
            args.IsValid = UtilityCheck.CheckObjCategoriesTopics(Convert.ToInt32(FormLabel), CatTopicID);

            if (args.IsValid)
            {
                args.IsValid = UtilityCheck.CheckObjMandatoryCategoriesTopics(Convert.ToInt32(FormLabel), CatTopicID);
            }

            if (!args.IsValid)
            {
                // With per-field validation the message is shown inline next to the category block
                // instead of only in the summary.
                if (IsValidationForEachField)
                {
                    CategoriesValidation.CssClass = "ErrorMsg CategoriesValidation";
                    CategoriesValidation.Display = ValidatorDisplay.Dynamic;
                    CategoriesValidation.Text = CategoriesValidation.ErrorMessage;
                }
                CategoriesRequired.Text = "CategoriesRequired";
            }
            else
            {
                CategoriesRequired.Text = "";
            }
        }
        #endregion

        #region Private methods

        /// <summary>
        /// Loads captions from several containers in turn: the form's B container for intro texts
        /// and the save button, the advisor container in advisor mode, the C container for the
        /// category block, the E container for the email message and the categories B container for
        /// the country confirmation. CULabelling holds the last one afterwards.
        /// </summary>
        private void Labelling()
        {
            CULabelling.LoadByName("nl_registration_B_" + FormLabel);
            Text1Label.InnerHtml = CULabelling.Fields["Text1Label"].Value;
            // An empty text hides its element instead of rendering an empty block.
            Text1Label.Visible = CULabelling.Fields["Text1Label"].Value == "" ? false : true;

            // Paragraph tags are stripped from the second text so it can sit inline.
            Text2Label.InnerHtml = CULabelling.Fields["Text2Label"].Value.Replace("<p>", "").Replace("</p>", "");
            Text2Label.Visible = CULabelling.Fields["Text2Label"].Value == "" ? false : true;

            Text3Label.InnerHtml = CULabelling.Fields["Text3Label"].Value;
            Text3Label.Visible = CULabelling.Fields["Text3Label"].Value == "" ? false : true;
            ValidationSummary1.HeaderText = CULabelling.Fields["AdviceHeaderText"].Value;
            Required = CULabelling.Fields["AdviceToolTipLabel"].Value;

            butSave.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);
            butSave.ToolTip = Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);

            if (EnableEmailSearch)
            {
                CULabelling.LoadByName("customeradvisor_k_" + FormLabel);

                // Only the exact value "1" allows pending contacts in the email search.
                if (CULabelling.Fields["advisor_allowPendingContacts"].Value == "1")
                {
                    allowPendingContacts = true;
                }
                // The standard save button is hidden in advisor mode; butSave2 takes its place.
                butSave.Visible = false;

                ltEmailCheck.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_checktitle"].Value, true);
                lblEmail2.Text = "Email";

                ltNewUserTitle.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_regtitle"].Value, true);

                butSearch.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_checkbuttonlabel"].Value, true);
                butSearch.ToolTip = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_checkbuttonlabel"].Value, true);
                butSave2.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_savebuttonlabel"].Value, true);
                butSave2.ToolTip = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_savebuttonlabel"].Value, true);

                butReset.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_resetbuttonlabel"].Value, true);
                butReset.ToolTip = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_resetbuttonlabel"].Value, true);

                ltModalError.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_emailsearchfail"].Value, true);
                ltModalSaved.Text = HttpUtility.HtmlDecode(CULabelling.Fields["advisor_savesuccessfullymessage"].Value);

                ltModalConfirm.Text = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_PendingContactMessage"].Value, true);
                spanEmailCheckError.InnerHtml = Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_emailsearchfail"].Value, true);

                // One surrounding paragraph tag pair is stripped so the error text fits inside a
                // span.
                if (spanEmailCheckError.InnerHtml.StartsWith("<p>", StringComparison.InvariantCultureIgnoreCase))
                {
                    spanEmailCheckError.InnerHtml = spanEmailCheckError.InnerHtml.Substring(3);
                }
                if (spanEmailCheckError.InnerHtml.EndsWith("</p>", StringComparison.InvariantCultureIgnoreCase))
                {
                    spanEmailCheckError.InnerHtml = spanEmailCheckError.InnerHtml.Substring(0, spanEmailCheckError.InnerHtml.Length - "</p>".Length);
                }
                litSaveSuccess.Text = litSaveSuccessReset.Text = HttpUtility.HtmlDecode(CULabelling.Fields["advisor_savesuccessfullymessage"].Value);
                litSaveUnSuccess.Text = HttpUtility.HtmlDecode(CULabelling.Fields["advisor_saveunsuccessfullymessage"].Value);

                Renmenex.Labelling.Labelling optinLbl = new Renmenex.Labelling.Labelling(FormLang);
                butSend_DoiMail_Yes.Text = optinLbl.getString("SendLinkLabel");
                btnSendDoiMail_No.Value = optinLbl.getString("NoLabel");

                lbSubscriptionDate.InnerText = Utility.EditorReplaceUmlaut(CULabelling.Fields["Advisor_PendingContactSubscribeDateLabel"].Value, true);
                lbAdvisor_PendingContactInfoLabel.InnerText = Utility.EditorReplaceUmlaut(CULabelling.Fields["Advisor_PendingContactInfoLabel"].Value, true);

                // Builds the script object parentFormConfig for the client-side parent/child
                // category checks. A field value "1" becomes the literal true, anything else
                // false, and the three texts are inserted between single quotes.
                parentCatConfig = string.Format(@"var parentFormConfig = {{
                                                isParentMandatory: {0},
                                                isChildMandatory: {1},
                                                messageParent: '{2}',
                                                messageChild: '{3}',
                                                catParentChangeValidationMessage: '{4}'
                                            }};", CULabelling.Fields["advisor_catparentmandatory"].Value == "1" ? "true" : "false",
                                                      CULabelling.Fields["advisor_catchildmandatory"].Value == "1" ? "true" : "false",
                                                      Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_catparentmandatorytext"].Value, true),
                                                      Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_catchildmandatorytext"].Value, true),
                                                      Utility.EditorReplaceUmlaut(CULabelling.Fields["advisor_catparentchangevalidationmessage"].Value, true));

                butSave2.Visible = cEmailSearch.Visible = true;
                butReset.Visible = CULabelling.Fields["advisor_displayresetbutton"].Value == "1";
            }

            CULabelling.LoadByName("nl_registration_C_" + FormLabel);
            CategoryTitleLiteral.Text = CULabelling.Fields["TitleLabel"].Value;
            CategoryTitleLabel.Visible = CULabelling.Fields["TitleLabel"].Value == "" ? false : true;
            CategoryTextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
            CategoryTextLabel.Visible = CULabelling.Fields["TextLabel"].Value == "" ? false : true;

            CategoriesValidation.ErrorMessage = CULabelling.Fields["AdviceCategoryLabel"].Value;

            cv.ErrorMessage = CULabelling.Fields["ErrorDisclaimer"].Value;

            CULabelling.LoadByName("nl_registration_E_" + FormLabel);

            // The email format message is the email caption without its star, followed by the E
            // container's "Korrekt" text.
            revEmail.Enabled = true;
            revEmail.ErrorMessage = DBLabelling.GetString("Email").Replace("*", "") + " " + CULabelling.Fields["Korrekt"].Value;

            CULabelling.LoadByName("nl_categories_B_" + FormLabel);
            lblCountryConfirm.Text = CULabelling.Fields["CountryConfirmLabel"].Value;
            CountryConfirmValidation.Text = CULabelling.Fields["CountryConfirmErrorMessage"].Value;
        }

        /// <summary>
        /// Walks the visible-field configuration: shown fields go to the ordered list or, when
        /// optional fields are active and the field has no mandatory_area flag, are moved into
        /// optionalContainer. Each row's caption and visibility are set, and text boxes without
        /// range or pattern validators receive a default pattern validator. The pending-contact
        /// rows are put first, and the captcha row last when active.
        /// </summary>
        private void setVisible()
        {
            DSVisibleFields = Formfield.VisibleFields(FormID);
            List<string> lstVisibleFields = new List<string>();
            List<string> lstOptionalFields = new List<string>();
            string path = string.Empty;
            bool visible = false;
            bool isOptionalField = false;
            for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++)
            {
                path = DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString();
                visible = Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]);
                isOptionalField = Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["mandatory_area"]);

                if (visible)
                {
                    // In the separated layout "PostalCode" and "City" are mapped to "PostalCode1"
                    // and "City1", so the separate rows are placed and shown.
                    if (_isPostalCitySeparated)
                    {
                        if (("row" + path).ToUpper().Equals("rowPostalCode".ToUpper())
                            || ("row" + path).ToUpper().Equals("rowCity".ToUpper()))
                        {
                            path = path + "1";
                        }
                    }

                    // Moving the row control out of orderedContainer into optionalContainer keeps
                    // its child controls but changes where it renders.
                    if (this.OptionallyFieldsSetting != null && this.OptionallyFieldsSetting.Activate && !isOptionalField)
                    {
                        Control control = orderedContainer.FindControl(string.Format("row{0}", path));
                        orderedContainer.Controls.Remove(control);
                        lstOptionalFields.Add(string.Format("row{0}", path));
                        optionalContainer.Controls.Add(control);
                    }
                    else
                    {
                        lstVisibleFields.Add(string.Format("row{0}", path));
                    }

                    // Placeholders use the caption of the unmapped field name.
                    var myControl = (TextBox)this.FindControl("txb" + path);
                    if (myControl != null && UsePlaceHolderForTextField) myControl.Attributes.Add("placeholder", DBLabelling.GetString(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString()));
                }

                if (!_isPostalCitySeparated) rowCity1.Visible = false;
                // Called for every configured field, visible or not, so turned-off fields have
                // their rows hidden.
                setVisibleFields(path, visible);

                // The unmapped field name is used here, so in the separated layout this looks at
                // txbPostalCode and txbCity.
                var textbox = (TextBox)this.FindControl("txb" + DSVisibleFields.Tables[0].Rows[i]["formfield"]);
                if (textbox != null)
                {
                    RangeValidator rav = (RangeValidator)this.FindControl("rav" + DSVisibleFields.Tables[0].Rows[i]["formfield"]);
                    RegularExpressionValidator regVal = (RegularExpressionValidator)this.FindControl("regVal_" + DSVisibleFields.Tables[0].Rows[i]["formfield"]);
                    if (rav == null && regVal == null)
                    {
                        RegularExpressionValidator revTxx = new RegularExpressionValidator();
                        revTxx.ID = "regVal_" + DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString();
                        revTxx.ControlToValidate = "txb" + DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString();
                        // The pattern accepts one or more characters none of which is "<", ">" or
                        // a double quote. A pattern validator passes empty input, so empty fields
                        // are left to the required validators.
                        revTxx.ValidationExpression = "^[^<>\"]+$";
                        revTxx.ErrorMessage = DBLabelling.GetString(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString());
                        revTxx.Display = ValidatorDisplay.None;
                        // Server-side only and not displayed inline; its message appears in the
                        // validation summary.
                        revTxx.EnableClientScript = false;
                        this.phForValidator.Controls.Add(revTxx);
                    }
                }
            }

            if (this._isCaptchaActivated)
            {
                lstVisibleFields.Add("rowCaptcha");
                this.rfvCaptcha.Enabled = true;
            }

            // The pending-contact header and subscription-date rows always come first in the
            // order; the search handlers decide whether they are visible.
            lstVisibleFields.Insert(0, "rowPendingContactHeader");
            lstVisibleFields.Insert(1, "rowPendingContactSubscriptionDate");

            // The ordered container renders its rows in the order of this list.
            orderedContainer.OrderedControlName = lstVisibleFields;
        }

        /// <summary>
        /// Sets one field's caption and the visibility of its "row" element and, when present, its
        /// "addrow" companion such as addrowComment.
        /// </summary>
        private void setVisibleFields(string row, bool visible)
        {
            string rowLabel = row;

            if (_isPostalCitySeparated)
            {
                // In the separated layout the "1" is removed for the caption key, so "PostalCode1"
                // reads the "PostalCode" caption.
                if (row.ToLower().IndexOf("postalcode") >= 0 || row.ToLower().IndexOf("city") >= 0)
                    rowLabel = rowLabel.Replace("1", "");
            }

            Literal litField = (Literal)this.FindControl("lbl" + row);
            if (litField != null) litField.Text = DBLabelling.GetString(rowLabel);

            Control tr = this.FindControl("row" + row);
            if (tr != null) tr.Visible = visible;

            tr = this.FindControl("addrow" + row);
            if (tr != null) tr.Visible = visible;
        }

        /// <summary>
        /// Marks each field that is obligatory by configuration, or by the selected topics, with a
        /// caption star, an enabled required or range validator and the "validation" styles; other
        /// fields get their validators disabled. Page_Load calls it and ValidateCategoryTopics
        /// calls it again.
        /// </summary>
        private void setObligatoryFields()
        {
            DSObligatoryFields = Formfield.ObligatoryFields(FormID);

            // On a postback with a selection, InitMandatoryValues refreshes MandatoryFormFields
            // before it is read below.
            if (Page.IsPostBack && CatTopicID.Trim(new char[] { ',' }) != string.Empty) InitMandatoryValues();
            for (int i = 0; i < DSObligatoryFields.Tables[0].Rows.Count; i++)
            {
                string path = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();
                // A field becomes mandatory through its obligatory flag or, while topics are
                // selected, through its id: with MandatoryFormFields ",3,7," the field with
                // formfield_id 7 is mandatory.
                bool mandatory = (bool)DSObligatoryFields.Tables[0].Rows[i]["obligatory"] || (CatTopicID.Trim(new char[] { ',' }) != string.Empty && MandatoryFormFields.IndexOf("," + DSObligatoryFields.Tables[0].Rows[i]["formfield_id"] + ",") >= 0);

                if (mandatory)
                {
                    try
                    {
                        Literal lit = (Literal)this.FindControl("lbl" + path);
						// The star is added only when not already present, so repeated calls leave
						// one star.
						if(lit.Text.IndexOf("<span class=\"validation\">*</span>")<0) lit.Text = lit.Text + "<span class=\"validation\">*</span>";

                        lit = (Literal)this.FindControl("lbl" + path + "1");
                        if (lit != null) if(lit.Text.IndexOf("<span class=\"validation\">*</span>")<0) lit.Text = lit.Text + "<span class=\"validation\">*</span>";
                        
                        string sPath = path;
                        if (_isPostalCitySeparated)
                        {
                            if (("row" + path).ToUpper().Equals("rowPostalCode".ToUpper())
                                || ("row" + path).ToUpper().Equals("rowCity".ToUpper()))
                            {
                                sPath = sPath + "1";
                            }
                        }

                        // The validator is looked up with the mapped name, so the separated layout
                        // enables rfvCity1 rather than rfvCity.
                        RequiredFieldValidator rfv = FindControl("rfv" + sPath) as RequiredFieldValidator;
                        if (rfv != null)
                        {
                            rfv.Text = "";
                            rfv.Enabled = true;
                            rfv.ErrorMessage = DBLabelling.GetString(path).Replace("*", "");
                            rfv.CssClass = "ErrorMsg " + path;
                        }

                        if (path.Equals("City", StringComparison.CurrentCultureIgnoreCase))
                        {
                            // The combined row uses the width classes with "Validation", the
                            // separated one plain "validation".
                            if (!_isPostalCitySeparated) ((TextBox)this.FindControl("txb" + path)).CssClass = "MiddleValidation";
                            else ((TextBox)this.FindControl("txb" + path + "1")).CssClass = "validation";
                        }
                        else if (path.Equals("PostalCode", StringComparison.CurrentCultureIgnoreCase))
                        {
                            if (!_isPostalCitySeparated) ((TextBox)this.FindControl("txb" + path)).CssClass = "SmallValidation";
                            else ((TextBox)this.FindControl("txb" + path + "1")).CssClass = "validation";
                        }
                        else
                        {
                            ((TextBox)this.FindControl("txb" + path)).CssClass = "validation";
                        }

                        if ((_isPostalCitySeparated && path.ToUpper().Equals("PostalCode".ToUpper()))
                            || (_isPostalCitySeparated && path.ToUpper().Equals("City".ToUpper())))
                            ((TextBox)this.FindControl("txb" + path + "1")).ToolTip = DBLabelling.GetString(path).Replace("*", "") + Required;
                        else
                        {
                            ((TextBox)this.FindControl("txb" + path)).ToolTip = DBLabelling.GetString(path).Replace("*", "") + Required;
                        }
                    }
                    catch
                    { }

                    try
                    {
                        RangeValidator rav = FindControl("rva" + path) as RangeValidator;
                        if (rav != null)
                        {
                            rav.Enabled = true;
                            rav.ErrorMessage = DBLabelling.GetString(path).Replace("*", "");
                            rav.Text = "";
                            rav.CssClass = "ErrorMsg " + path;
                        }

                        DropDownList ddl = FindControl("ddl" + path) as DropDownList;
                        if (ddl != null)
                        {
                            ddl.CssClass = "validation";
                            ddl.ToolTip = DBLabelling.GetString(path) + Required;
                        }

                        // Catches the salutation radio list that Page_Init put in place under the
                        // dropdown's ID.
                        RadioButtonList rbl = FindControl("ddl" + path) as RadioButtonList;
                        if (rbl != null)
                        {
                            rbl.ToolTip = DBLabelling.GetString(path) + Required;
                        }
                    }
                    catch
                    { }
                }
                else
                {
                    // Not mandatory: a missing validator or box throws and is ignored, which
                    // leaves the remaining statement of that block undone.
                    try
                    {
                        ((RequiredFieldValidator)this.FindControl("rfv" + path)).Enabled = false;
                        ((TextBox)this.FindControl("txb" + path)).ToolTip = DBLabelling.GetString(path);
                    }
                    catch
                    { }

                    try
                    {
                        ((RangeValidator)this.FindControl("rva" + path)).Enabled = false;
                        ((DropDownList)this.FindControl("ddl" + path)).ToolTip = DBLabelling.GetString(path);
                    }
                    catch
                    { }
                }
            }
            // The salutation message is set on every call whatever the configuration.
            rfvSalutationID.ErrorMessage = DBLabelling.GetString("SalutationID").Replace("*", "");
        }

        /// <summary>
        /// The only hidden field handled here is LanguageID: the form language is preselected and
        /// its row hidden, so new contacts get FormLang through setContact.
        /// </summary>
        private void setHiddenFields()
        {
            DSHiddenFields = Formfield.HiddenFields(FormID);
            for (int i = 0; i < DSHiddenFields.Tables[0].Rows.Count; i++)
            {
                string path = DSHiddenFields.Tables[0].Rows[i]["formfield"].ToString();
                if (path == "LanguageID")
                {
                    ddlLanguageID.Items.FindByValue(FormLang.ToString()).Selected = true;
                    this.FindControl("rowLanguageID").Visible = false;
                }
            }
        }

        /// <summary>
        /// Stores the selected topics for the saved contact. Without a ContactID it requires
        /// change-request approval and writes the selection into the latest history entry; with one
        /// it saves through PublicCategories with arguments chosen by the opt-in mode.
        /// </summary>
        private void SetCategories(string regMode)
        {
            if (string.IsNullOrEmpty(this.Contact.ContactID))
            {
                if (UseChangeRequestApproval)
                {
                    string strCatTopicSave = CatTopicID;
                    if (!string.IsNullOrEmpty(CatTopicID))
                    {
                        strCatTopicSave = string.Empty;
                        string[] catTopicIds = CatTopicID.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        for (int i = 0; i < catTopicIds.Length; i++)
                        {
                            if (languageCheckedList.ContainsKey(catTopicIds[i]))
                            {
                                // Topics with posted languages are written as "id:lang-lang", so
                                // ",5,8," with languages "1,3" for topic 8 becomes "5,8:1-3" after
                                // the trailing comma is trimmed.
                                strCatTopicSave += string.Format("{0}:{1},", catTopicIds[i], languageCheckedList[catTopicIds[i]].Replace(",", "-"));
                            }
                            else
                            {
                                strCatTopicSave += string.Format("{0},", catTopicIds[i]);
                            }
                        }
                    }

                    strCatTopicSave = strCatTopicSave.Trim(",".ToCharArray());
                    this.Contact.UpdateLatestAddedHistoryEntryWithCategoriesByEmail(this.Contact.Email, FormID, strCatTopicSave);
                }
                else
                {
                    throw new Exception("Can not add categories to a contact that has no ContactID, when UseChangeRequestApproval is false");
                }
            }
            else
            {
                // Mode "2" saves with "0" and true, every other mode with "1" and false.
                if (regMode == "2")
                {
                    PublicCategories.saveCategories(CatTopicID, this.Contact.ContactID, "0", true, FormID.ToString());
                }
                else
                {
                    PublicCategories.saveCategories(CatTopicID, this.Contact.ContactID, "1", false, FormID.ToString());
                }
            }
        }

        /// <summary>
        /// Sends the registration mail to the contact: sender, alias, subject and text come from
        /// the named template, placeholders are filled by Address.ReplaceContact with the base URL.
        /// With AdditionalText the F template's text is put in front and its recipient replaces the
        /// contact.
        /// </summary>
        private void BuildEmail(string LoadLabellingName, bool AdditionalText)
        {
            CULabelling.LoadByName(LoadLabellingName);
            if (this.Contact != null) CULabelling.LanguageCode = int.Parse(this.Contact.LanguageID);

            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
            SendMessage.Recipient = Contact.Email;
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["Subject"].Plaintext, true);

            (CULabelling.Fields["Text"]).IsMail = true;
            string text = CULabelling.Fields["Text"].Plaintext;
            if (AdditionalText)
            {
                CULabelling.LoadByName("nl_registration_F_" + FormLabel);
                SendMessage.Recipient = CULabelling.Fields["Recipient"].Plaintext;
                text = CULabelling.Fields["TextLabel"].Plaintext + text;
            }
            string URL = GetCurrentURL();
            text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(text, true);
            SendMessage.Body = this.Address.ReplaceContact(Contact, text, URL, FormLabel);

            SendMessage.Send();
        }

        /// <summary>
        /// Sends the notification mail to the contact when the template's Active field is set.
        /// "[NLProfilURL]" becomes the profile link, and "[InputData]" becomes the entered data
        /// when SendInputData is set, otherwise it is removed.
        /// </summary>
        private void BuildNotificationMail(string LoadLabellingName, bool AdditionalText)
        {
            CULabelling.LoadByName(LoadLabellingName);
            // "-1" means no language was chosen by the save branch, so the form language is used.
            if (sendMailLang == "-1")
            {
                sendMailLang = FormLang.ToString();
            }
            CULabelling.LanguageCode = int.Parse(sendMailLang);

            bool IsActive, IsSendData;
            Field Active = CULabelling.Fields["Active"];
            string Active1 = CULabelling.Fields["Active"].Value;
            IsActive = CULabelling.Fields["Active"].Value != "";
            IsSendData = CULabelling.Fields["SendInputData"].Value != "";

            if (IsActive)
            {
                SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
                SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
                SendMessage.Recipient = Contact.Email;
                SendMessage.RecipientAlias = "";
                SendMessage.Subject = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["Subject"].Plaintext, true);

                (CULabelling.Fields["Text"]).IsMail = true;
                string text = CULabelling.Fields["Text"].Plaintext;
                text = text.Replace("[NLProfilURL]", GetProfileURL("20"));
                if (IsSendData)
                {
                    text = text.Replace("[InputData]", GetInputData(null, true, null, true, sendMailLang));
                }
                else
                {
                    text = text.Replace("[InputData]", "");
                }

                string URL = GetCurrentURL();
                text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(text, true);
                SendMessage.Body = this.Address.ReplaceContact(Contact, text, URL, FormLabel);

                SendMessage.Send();
            }
        }

        /// <summary>
        /// Sends the new-user notice to the template's Receiver address when Active is set;
        /// "[InputData]" is filled with the contact data, categories and entry date in the form
        /// language.
        /// </summary>
        private void BuildNewUserNotification(string LoadLabellingName, bool AdditionalText)
        {
            CULabelling.LanguageCode = FormLang;
            CULabelling.LoadByName(LoadLabellingName);

            bool IsActive;
            Field Active = CULabelling.Fields["Active"];
            string Active1 = CULabelling.Fields["Active"].Value;
            IsActive = CULabelling.Fields["Active"].Value != "";

            if (IsActive)
            {
                SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
                SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
                SendMessage.Recipient = CULabelling.Fields["Receiver"].Plaintext;
                SendMessage.RecipientAlias = "";
                SendMessage.Subject = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["Subject"].Plaintext, true);

                (CULabelling.Fields["Text"]).IsMail = true;
                string text = CULabelling.Fields["Text"].Plaintext;
                text = text.Replace("[InputData]", GetInputData(true, true, null, false, FormLang.ToString()));

                string URL = GetCurrentURL();
                text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(text, true);
                SendMessage.Body = this.Address.ReplaceContact(Contact, text, URL, FormLabel);

                SendMessage.Send();
            }
        }

        private void BuildNotificationPerTopic(string LoadLabellingName)
        {
            // load default notification setting
            CULabelling.LanguageCode = FormLang;
            CULabelling.LoadByName(LoadLabellingName);

            bool IsActive;
            string Sender, SenderAlias;
            IsActive = CULabelling.Fields["active"].Value != "";
            Sender = CULabelling.Fields["sender"].Value;
            SenderAlias = CULabelling.Fields["alias"].Value;

            if (IsActive)
            {
                // get child object - NL_category_notification
                Objects objGroup = CULabelling.GetChildObjects();
                Obj category_notification = objGroup["category_notification"];
                //get all category topic to compare
                DataTable dtCatTopic = Utility.GetCategoriesTopicsList(FormLang);
                // New contacts have no earlier subscriptions, so all newly selected rows count;
                // existing contacts only count topics they did not have.
                DataTable subscribedCat = CurrentTopicCategoryIdList == "" ? SubscribedTable : NewOnlySubscribedTable;
                foreach (Container container in category_notification.Containers)
                {
                    container.LanguageCode = FormLang;
                    string dimension, category, receiver, subject, notificationText, keyname;
                    bool IsNotificationActive;
                    IsNotificationActive = container.Fields["active"].Value != "";
                    dimension = Utility.EditorReplaceUmlaut(container.Fields["dimension"].Value, true);
                    category = Utility.EditorReplaceUmlaut(container.Fields["category"].Value, true);
                    receiver = container.Fields["receiver"].Value;
                    subject = Utility.EditorReplaceUmlaut(container.Fields["subject"].Value, true);
                    container.Fields["Text"].IsMail = true;
                    notificationText = container.Fields["text"].Value;
                    // A container with dimension "A" and category "B" gives the key "A-B", which
                    // must equal a topic's trimmed keyname.
                    keyname = string.Format("{0}-{1}", dimension.Trim(), category.Trim());

                    if (IsNotificationActive && keyname != "" && IsCategoryTopicExists(keyname, dtCatTopic))
                    {
                        if (IsSelectedCategoryTopic(dimension, category, subscribedCat))
                        {
                            SendMessage.Sender = Sender;
                            SendMessage.SenderAlias = SenderAlias;
                            SendMessage.Recipient = receiver;
                            SendMessage.RecipientAlias = "";
                            SendMessage.Subject = subject;
                            string text = notificationText;
                            text = text.Replace("[InputData]", GetInputData(true, true, true, false, FormLang.ToString()));
                            string URL = GetCurrentURL();
                            text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(text, true);
                            SendMessage.Body = this.Address.ReplaceContact(Contact, text, URL, FormLabel);
                            SendMessage.Send();
                        }
                    }
                }
                CurrentSendEmailCatTopicId = string.Empty;
            }
        }

        /// <summary>
        /// True when a topic with this keyname is in the current selection. CatTopicID is already
        /// comma-wrapped, so the extra commas give ",,5,8,," which still matches ",5,".
        /// </summary>
        private bool IsCategoryTopicExists(string keyname, DataTable categoriesTopicsList)
        {
            string checkCatTopidValue = "," + CatTopicID + ",";
            foreach (DataRow dr in categoriesTopicsList.Rows)
            {
                if (keyname == dr["keyname"].ToString().Trim())
                {
                    if (checkCatTopidValue.IndexOf("," + dr["categories_topics_id"].ToString() + ",") >= 0)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Looks up a row by the categories and topics columns and, as a side effect, stores its id
        /// in CurrentSendEmailCatTopicId or clears it.
        /// </summary>
        private bool IsSelectedCategoryTopic(string catagory, string topic, DataTable selectedCatTopic)
        {
            DataRow[] rows = selectedCatTopic.Select(string.Format("categories='{0}' AND topics='{1}'", catagory, topic));
            if (rows.Length > 0)
            {
                this.CurrentSendEmailCatTopicId = rows[0]["categories_topics_id"].ToString();
                return true;
            }
            else
            {
                CurrentSendEmailCatTopicId = string.Empty;
                return false;
            }
        }

        private string GetProfileURL(string deliveryId)
        {
            string port = Request.ServerVariables["SERVER_PORT"];
            string protocol = Request.ServerVariables["SERVER_PORT_SECURE"];
            if (protocol == null || protocol == "0")
                protocol = "http://";
            else
                protocol = "https://";

            if (port == null || port == "80" || port == "443") port = ""; else port = ":" + port;
            string URL = String.Format("{0}{1}{2}{3}", protocol, Request.ServerVariables["SERVER_NAME"], port, Request.ApplicationPath);

            string ProfileURL = String.Format("{0}{1}?co={2}&ci={3}&fi={4}", URL, "/nlpro.aspx", Contact.Code, Contact.ContactID, FormLabel);

            return ProfileURL;
        }

        /// <summary>
        /// Assembles the plain-text data block for mails: an optional ContactID line, the contact
        /// data, an optional categories block and an optional entry date. A null flag counts as
        /// false.
        /// </summary>
        private string GetInputData(bool? includedRegDate, bool? includedCategories, bool? includedContactID, bool? hideBgItems, string emailLang)
        {
            StringBuilder data = new StringBuilder();

            DSVisibleFields = Formfield.VisibleFields(FormID);
            if (includedContactID.HasValue && includedContactID.Value)
            {
                data.AppendLine(GetFieldLabelAndValue("ContactID_value", emailLang));
                data.AppendLine("");
            }

            Utility uti = new Utility();
            // For a valid contact the data comes from shadowContact, rebuilt here from the form
            // input; otherwise from Contact.
            if (this.Contact.ContactStatus == "3")
            {
                TmpUpdateContact();
                data.AppendLine(uti.GetContactData(shadowContact, int.Parse(FormLabel), emailLang));
            }
            else
            {
                data.AppendLine(uti.GetContactData(Contact, int.Parse(FormLabel), emailLang));
            }

            string strResult;
            // hideBgItems selects the "Categories_no_bg" form of the categories block.
            if (hideBgItems.HasValue && hideBgItems.Value)
                strResult = GetFieldLabelAndValue("Categories_no_bg", emailLang);
            else
                strResult = GetFieldLabelAndValue("Categories", emailLang);

            if (strResult != "" && includedCategories.HasValue && includedCategories.Value)
            {
                data.AppendLine("");
                data.Append(strResult);
            }

            if (includedRegDate.HasValue && includedRegDate.Value)
            {
                if (strResult != "") data.AppendLine("");
                data.AppendLine("");
                data.Append(GetFieldLabelAndValue("RegDate", emailLang));
            }

            return data.ToString();
        }

        /// <summary>
        /// Returns "label: value" plus a line break for one computed field, or "" when the value is
        /// empty or the name is unknown. The categories variants list CurrentSendEmailCatTopicId
        /// only when set, otherwise the whole selection, and use SubscribedTable instead of id
        /// strings when individualTopicLanguage is "1".
        /// </summary>
        private string GetFieldLabelAndValue(string fieldName, string emailLang)
        {
            MailLabelling = new Renmenex.Contact.Labelling(emailLang);
            string label = MailLabelling.GetString(fieldName);

            string strValue = "";

            switch (fieldName.ToLower())
            {
                case "categories":
                    if (CurrentSendEmailCatTopicId == string.Empty)
                    {
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, SubscribedTable, false, FormID.ToString());
                        }
                        else
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, CatTopicID, false, FormID.ToString());
                    }
                    else
                    {
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            DataTable dt = SubscribedTable.Clone();
                            DataRow[] drs = SubscribedTable.Select(string.Format("categories_topics_id='{0}'", CurrentSendEmailCatTopicId));
                            if (drs.Length > 0)
                            {
                                foreach (DataRow dr in drs) dt.ImportRow(dr);
                            }
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, dt, false, FormID.ToString());
                        }
                        else
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, CurrentSendEmailCatTopicId, false, FormID.ToString());
                    }

                    label = MailLabelling.GetString("categorie");
                    break;
                case "categories_no_bg":
                    if (CurrentSendEmailCatTopicId == string.Empty)
                    {
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, SubscribedTable, true, FormID.ToString());
                        }
                        else
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, CatTopicID, true, FormID.ToString());
                    }
                    else
                    {
                        if (Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                        {
                            DataTable dt = SubscribedTable.Clone();
                            DataRow[] drs = SubscribedTable.Select(string.Format("categories_topics_id='{0}'", CurrentSendEmailCatTopicId));
                            if (drs.Length > 0)
                            {
                                foreach (DataRow dr in drs) dt.ImportRow(dr);
                            }
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, dt, true, FormID.ToString());
                        }
                        else
                            strValue = "\r\n" + Utility.GetSubscriptionTopics(Contact.ContactID, emailLang, CurrentSendEmailCatTopicId, true, FormID.ToString());
                    }

                    label = MailLabelling.GetString("categorie");
                    break;
                case "regdate":
                    // Entry date is the current local time in the format day.month.year
                    // hours:minutes.
                    strValue = DateTime.Now.ToString("dd.MM.yyyy HH:mm");
                    label = MailLabelling.GetString("DateOfEntry");
                    break;
                case "contactid_value":
                    label = MailLabelling.GetString("ContactID");
                    strValue = Contact.ContactID;
                    break;
            }

            if (strValue == "") return "";
            else return String.Format("{0}: {1}\r\n", label.Trim(), strValue.Trim());
        }

        /// <summary>
        /// Reads a property of shadowContact by field name, dropping a trailing "ID" first, so
        /// "SalutationID" reads "Salutation". An unknown property gives "".
        /// </summary>
        private string GetContactValue(string fieldName)
        {
            string ret = "";

            if (fieldName.LastIndexOf("ID") == fieldName.Length - 2)
                fieldName = fieldName.Substring(0, fieldName.Length - 2);

            PropertyInfo property = shadowContact.GetType().GetProperty(fieldName);

            if (property != null)
            {
                ret = property.GetValue(shadowContact, null).ToString();
            }
            return ret;
        }

        // for email
        private void TmpUpdateContact()
        {
            // Copies the form into a new unsaved contact, like setContact but without InvestorType
            // and tracking confirmation. Status is "3", or "2" for opt-in modes "2" and "3"; the
            // password is generated and replaced by a typed one.
            shadowContact = new Renmenex.Contact.Contact();
            shadowContact.SalutationID = GetSalutationId();
            shadowContact.TitleID = ddlTitleID.SelectedItem.Value;
            shadowContact.SurName = txbSurName.Text;
            shadowContact.FirstName = txbFirstName.Text;

            shadowContact.Company = txbCompany.Text;
            shadowContact.PositionID = ddlPositionID.SelectedItem.Value;
            shadowContact.JobID = ddlJobID.SelectedItem.Value;
            shadowContact.BranchID = ddlBranchID.SelectedItem.Value;
            shadowContact.EmployeeID = ddlEmployeeID.SelectedItem.Value;
            shadowContact.DepartementID = ddlDepartementID.SelectedItem.Value;

            shadowContact.DateOfBirth = txbDateOfBirth.Text;
            shadowContact.CompanyFormation = txbCompanyFormation.Text;

            shadowContact.SexID = ddlSexID.SelectedItem.Value;
            shadowContact.MaritalStatusID = ddlMaritalStatusID.SelectedItem.Value;
            shadowContact.Middlename = txbadrMiddleName.Text;
            shadowContact.JobPosition = txbadrJob_position.Text;
            shadowContact.Job = txbadrJob.Text;
            shadowContact.Branch = txbadrBranch.Text;
            shadowContact.Employee = txbadrEmployee.Text;
            shadowContact.Departement = txbadrDepartement.Text;

            shadowContact.Address1 = txbAddress1.Text;
            shadowContact.Address2 = txbAddress2.Text;
            shadowContact.PostBox = txbPostBox.Text;

            if (ddlCountryCode.SelectedItem != null)
            {
                shadowContact.CountryCode = ddlCountryCode.SelectedItem.Value;
            }

            if (_isPostalCitySeparated)
            {
                shadowContact.PostalCode = txbPostalCode1.Text;
                shadowContact.City = txbCity1.Text;
            }
            else
            {
                shadowContact.PostalCode = txbPostalCode.Text;
                shadowContact.City = txbCity.Text;
            }

            shadowContact.Region = txbRegion.Text;
            shadowContact.RegionID = ddladrRegionID.SelectedItem.Value;

            shadowContact.District = txbadrDistrict.Text;
            shadowContact.DistrictID = ddladrDistrictID.SelectedItem.Value;

            shadowContact.Phone = txbPhone.Text;
            shadowContact.PhoneCompany = txbPhoneCompany.Text;
            shadowContact.Mobile = txbMobile.Text;
            shadowContact.Fax = txbFax.Text;
            shadowContact.Email = txbEmail.Text;
            shadowContact.Web = txbWeb.Text;
            shadowContact.Phone3 = txbadrPhone3.Text;
            shadowContact.Phone4 = txbadrPhone4.Text;
            shadowContact.Phone5 = txbadrPhone5.Text;
            shadowContact.Email2 = txbadrEmail2.Text;
            shadowContact.Web2 = txbadrWeb2.Text;
            shadowContact.ContactStatus = "3";
            if (this.Address.GetOptInMode(FormID) == "2")
            {
                shadowContact.ContactStatus = "2";
            }
            if (this.Address.GetOptInMode(FormID) == "3")
            {
                shadowContact.ContactStatus = "2";
            }

            shadowContact.Password = this.Address.getPassword();
            if (txbPassword.Text != "")
            {
                shadowContact.Password = txbPassword.Text;
            }

            shadowContact.LanguageID = ddlLanguageID.SelectedItem.Value;
            shadowContact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
            shadowContact.Comment = txbComment.Text;
            shadowContact.Code = this.Address.getCode();
            shadowContact.Supplement1 = txbadrSupplement1.Text;
            shadowContact.Supplement2 = txbadrSupplement2.Text;
            shadowContact.Supplement3 = txbadrSupplement3.Text;
            shadowContact.Supplement4 = txbadrSupplement4.Text;
            shadowContact.Supplement5 = txbadrSupplement5.Text;
            shadowContact.Supplement1ID = ddladrSupplementID1.SelectedItem.Value;
            shadowContact.Supplement2ID = ddladrSupplementID2.SelectedItem.Value;
            shadowContact.Supplement3ID = ddladrSupplementID3.SelectedItem.Value;
            shadowContact.Supplement4ID = ddladrSupplementID4.SelectedItem.Value;
            shadowContact.IP = Request.UserHostAddress;

            
             if (txbUsername != null)
             {
                shadowContact.Username = txbUsername.Text;
             }
        }

        #region Update Contact Required Only
        /// <summary>
        /// Decides whether a field of an existing contact may be overwritten. The overwrite value
        /// NotOverwriteExistOnly allows it only when the stored value is empty, or "0" for
        /// dropdowns; OverwriteExistOrNot always allows it; any other value or a field not in the
        /// visible list refuses. Advisor mode always allows it.
        /// </summary>
        private bool IsUpdate(string oldValue, string fieldname, bool isDropdown)
        {
            bool rst = false;
            // Field names are matched without regard to case.
            DSVisibleFields.Tables[0].CaseSensitive = false;
            DataRow[] visibleColumns = DSVisibleFields.Tables[0].Select(string.Format("formfield = '{0}'", fieldname));
            if (visibleColumns.Length > 0)
            {
                object oOverwrite = visibleColumns[0]["overwrite"];
                int overwrite = Convert.IsDBNull(oOverwrite) || (oOverwrite == null) ? 0 : Convert.ToInt32(oOverwrite);
                if (overwrite == (int)FormfieldOverwriteType.NotOverwriteExistOnly) //dont overwrite
                {
                    if (isDropdown)
                    {
                        if (oldValue == null || oldValue.Trim() == "" || oldValue == "0") rst = true;
                    }
                    else
                    {
                        if (oldValue == null || oldValue.Trim() == "") rst = true;
                    }
                }
                else if (overwrite == (int)FormfieldOverwriteType.OverwriteExistOrNot) //overwrite
                {
                    rst = true;
                }
            }

            if (EnableEmailSearch)
                return true;
            else return rst;
        }

        /// <summary>
        /// Applies the form to an existing contact field by field through IsUpdate. Text properties
        /// whose name matches a "txb" control are handled by reflection, so property SurName pairs
        /// with txbSurName; fields whose controls are named differently, dropdowns, password and
        /// username are handled one by one below.
        /// </summary>
        private void UpdateRequiredOnly()
        {
            PropertyInfo[] properties = Contact.GetType().GetProperties();
            foreach (PropertyInfo p in properties)
            {
                TextBox txtbox;

                if (_isPostalCitySeparated && p.Name.ToUpper().Equals("PostalCode".ToUpper())
                    || _isPostalCitySeparated && p.Name.ToUpper().Equals("City".ToUpper()))
                {
                    txtbox = (TextBox)this.FindControl("txb" + p.Name + "1");
                }
                else txtbox = (TextBox)this.FindControl("txb" + p.Name);

                if (txtbox != null)
                {
                    string oldValue = p.GetValue(Contact, null).ToString();
                    if (IsUpdate(oldValue, p.Name, false)) p.SetValue(Contact, txtbox.Text, null);
                }
            }

            if (IsUpdate(Contact.SalutationID, "SalutationID", true))
            {
                Contact.SalutationID = GetSalutationId();
            }

            Contact.IP = Request.UserHostAddress;

            // Code and password are generated only when the stored contact has none.
            if (string.IsNullOrEmpty(Contact.Code)) Contact.Code = Address.getCode();
            if (string.IsNullOrEmpty(Contact.Password)) Contact.Password = Address.getPassword();
            if (txbPassword.Text != "")
            {
                if (IsUpdate(Contact.Password, "Password", false))
                    Contact.Password = txbPassword.Text;
            }

            if (txbUsername != null)
            {
                if (IsUpdate(Contact.Username, "Username", false))
                    Contact.Username = txbUsername.Text;
            }

            // Dropdowns are applied only when an item is selected, so an empty list leaves the
            // stored value.
            if (ddlTitleID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.TitleID, "TitleID", true)) Contact.TitleID = ddlTitleID.SelectedItem.Value;
            }

            if (ddlPositionID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.PositionID, "PositionID", true))
                    Contact.PositionID = ddlPositionID.SelectedItem.Value;
            }
            if (IsUpdate(Contact.JobPosition, "adrJob_position", false))
                Contact.JobPosition = txbadrJob_position.Text;

            if (ddlJobID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.JobID, "JobID", true))
                    Contact.JobID = ddlJobID.SelectedItem.Value;
            }

            if (ddlBranchID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.BranchID, "BranchID", true))
                    Contact.BranchID = ddlBranchID.SelectedItem.Value;
            }

            if (ddlEmployeeID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.EmployeeID, "EmployeeID", true))
                    Contact.EmployeeID = ddlEmployeeID.SelectedItem.Value;
            }

            if (ddlDepartementID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.DepartementID, "DepartementID", true))
                    Contact.DepartementID = ddlDepartementID.SelectedItem.Value;
            }

            if (ddlSexID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.SexID, "SexID", true))
                    Contact.SexID = ddlSexID.SelectedItem.Value;
            }

            if (ddlMaritalStatusID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.MaritalStatusID, "MaritalStatusID", true))
                    Contact.MaritalStatusID = ddlMaritalStatusID.SelectedItem.Value;
            }

            if (ddlCountryCode.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.CountryCode, "CountryCode", true))
                    Contact.CountryCode = ddlCountryCode.SelectedItem.Value;
            }

            if (ddladrRegionID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.RegionID, "adrRegionID", true)) Contact.RegionID = ddladrRegionID.SelectedItem.Value;
            }

            if (ddladrDistrictID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.DistrictID, "adrDistrictID", true)) Contact.DistrictID = ddladrDistrictID.SelectedItem.Value;
            }

            if (ddlLanguageID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.LanguageID, "LanguageID", true)) Contact.LanguageID = ddlLanguageID.SelectedItem.Value;
            }

            if (ddlMailFormatID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.MailFormatID, "MailFormatID", true)) Contact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
            }

            if (ddladrSupplementID1.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.Supplement1ID, "adrSupplementID1", true))
                    Contact.Supplement1ID = ddladrSupplementID1.SelectedItem.Value;
            }

            if (ddladrSupplementID2.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.Supplement2ID, "adrSupplementID2", true))
                    Contact.Supplement2ID = ddladrSupplementID2.SelectedItem.Value;
            }

            if (ddladrSupplementID3.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.Supplement3ID, "adrSupplementID3", true))
                    Contact.Supplement3ID = ddladrSupplementID3.SelectedItem.Value;
            }

            if (ddladrSupplementID4.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.Supplement4ID, "adrSupplementID4", true))
                    Contact.Supplement4ID = ddladrSupplementID4.SelectedItem.Value;
            }

            if (ddlInvestorTypeID.SelectedIndex >= 0)
            {
                if (IsUpdate(Contact.InvestorTypeID, "InvestorTypeID", true)) Contact.InvestorTypeID = ddlInvestorTypeID.SelectedItem.Value;
            }
        }
        #endregion

        /// <summary>
        /// Copies every form field into Contact for a new registration. Status is "3", or "2" for
        /// opt-in modes "2" and "3"; a password is generated when the passwordCreate setting is "1"
        /// or "True", and a typed password always wins.
        /// </summary>
        private void setContact()
        {
            Contact.SalutationID = GetSalutationId();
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
            Contact.Middlename = txbadrMiddleName.Text;
            Contact.JobPosition = txbadrJob_position.Text;
            Contact.Job = txbadrJob.Text;
            Contact.Branch = txbadrBranch.Text;
            Contact.InvestorType = txbadrInvestorType.Text;
            if (ddlInvestorTypeID != null && ddlInvestorTypeID.SelectedItem != null)
                Contact.InvestorTypeID = ddlInvestorTypeID.SelectedItem.Value;
            Contact.Employee = txbadrEmployee.Text;
            Contact.Departement = txbadrDepartement.Text;

            Contact.Address1 = txbAddress1.Text;
            Contact.Address2 = txbAddress2.Text;
            Contact.PostBox = txbPostBox.Text;

            if (ddlCountryCode.SelectedItem != null)
            {
                Contact.CountryCode = ddlCountryCode.SelectedItem.Value;
            }

            if (_isPostalCitySeparated)
            {
                Contact.PostalCode = txbPostalCode1.Text;
                Contact.City = txbCity1.Text;
            }
            else
            {
                Contact.PostalCode = txbPostalCode.Text;
                Contact.City = txbCity.Text;
            }

            Contact.Region = txbRegion.Text;
            Contact.RegionID = ddladrRegionID.SelectedItem.Value;

            Contact.District = txbadrDistrict.Text;
            Contact.DistrictID = ddladrDistrictID.SelectedItem.Value;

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

            Contact.ContactStatus = "3";
            if (this.Address.GetOptInMode(FormID) == "2")
            {
                Contact.ContactStatus = "2";
            }
            if (this.Address.GetOptInMode(FormID) == "3")
            {
                Contact.ContactStatus = "2";
            }

            string _passwordCreate = Formfield.getSettingByKey(FormID, "passwordCreate");
            if (_passwordCreate == "1" || _passwordCreate == "True")
                Contact.Password = this.Address.getPassword();
            if (txbPassword.Text != "")
            {
                Contact.Password = txbPassword.Text;
            }

            Contact.LanguageID = ddlLanguageID.SelectedItem.Value;
            Contact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
            Contact.Comment = txbComment.Text;
            Contact.Code = this.Address.getCode();
            Contact.Supplement1 = txbadrSupplement1.Text;
            Contact.Supplement2 = txbadrSupplement2.Text;
            Contact.Supplement3 = txbadrSupplement3.Text;
            Contact.Supplement4 = txbadrSupplement4.Text;
            Contact.Supplement5 = txbadrSupplement5.Text;
            Contact.Supplement1ID = ddladrSupplementID1.SelectedItem.Value;
            Contact.Supplement2ID = ddladrSupplementID2.SelectedItem.Value;
            Contact.Supplement3ID = ddladrSupplementID3.SelectedItem.Value;
            Contact.Supplement4ID = ddladrSupplementID4.SelectedItem.Value;
            Contact.IP = Request.UserHostAddress;
            Contact.TrackingConfirmation = ckbTrackingConfirmation.Checked;

            if (txbUsername != null)
            {
                Contact.Username = txbUsername.Text;
            }
        }

        /// <summary>
        /// Binds every lookup list in the form language; the language list itself is loaded with 0.
        /// The salutation radio list, when present, is bound from its own Salutations instance.
        /// </summary>
        private void InitLists()
        {
            int languageId = FormLang;

            CULanguages = new Renmenex.ContentUpdate.Languages();
            CULanguages.Load(0);
            ddlLanguageID.DataSource = CULanguages;
            ddlLanguageID.DataBind();

            ddlCountryCode.DataSource = new Renmenex.Contact.Countries(languageId, false);
            ddlCountryCode.DataBind();

            ddlTitleID.DataSource = new Renmenex.Contact.Titles(languageId, false);
            ddlTitleID.DataBind();

            ddlSalutationID.DataSource = new Renmenex.Contact.Salutations(false, languageId);
            ddlSalutationID.DataBind();

            if (UseRadioForSalutation)
            {
                RadioButtonList rdbSalutationID = rowSalutationID.FindControl("ddlSalutationID") as RadioButtonList;
                if (rdbSalutationID != null)
                {
                    rdbSalutationID.DataSource = new Renmenex.Contact.Salutations(false, languageId);
                    rdbSalutationID.DataBind();
                }
            }

            ddlPositionID.DataSource = new Renmenex.Contact.Positions(languageId, false);
            ddlPositionID.DataBind();

            ddlJobID.DataSource = new Renmenex.Contact.Jobs(languageId, false);
            ddlJobID.DataBind();

            ddlBranchID.DataSource = new Renmenex.Contact.Branches(languageId, false);
            ddlBranchID.DataBind();

            ddlInvestorTypeID.DataSource = new Renmenex.Contact.InvestorTypes(languageId, false);
            ddlInvestorTypeID.DataBind();

            ddlEmployeeID.DataSource = new Renmenex.Contact.EmployeeNumbers();
            ddlEmployeeID.DataBind();

            ddlDepartementID.DataSource = new Renmenex.Contact.Departments(languageId, false);
            ddlDepartementID.DataBind();

            ddlSexID.DataSource = new Renmenex.Contact.Sexes(languageId, false);
            ddlSexID.DataBind();

            ddlMaritalStatusID.DataSource = new Renmenex.Contact.MaritalStates(languageId, false);
            ddlMaritalStatusID.DataBind();

            ddlMailFormatID.DataSource = new Renmenex.Contact.MailFormats(false);
            ddlMailFormatID.DataBind();

            ddladrRegionID.DataSource = new Renmenex.Contact.Regions(languageId, false);
            ddladrRegionID.DataBind();

            ddladrDistrictID.DataSource = new Renmenex.Contact.Districts(languageId, false);
            ddladrDistrictID.DataBind();

            ddladrSupplementID1.DataSource = new Renmenex.Contact.Supplements(languageId, false, 1);
            ddladrSupplementID1.DataBind();

            ddladrSupplementID2.DataSource = new Renmenex.Contact.Supplements(languageId, false, 2);
            ddladrSupplementID2.DataBind();

            ddladrSupplementID3.DataSource = new Renmenex.Contact.Supplements(languageId, false, 3);
            ddladrSupplementID3.DataBind();

            ddladrSupplementID4.DataSource = new Renmenex.Contact.Supplements(languageId, false, 4);
            ddladrSupplementID4.DataBind();
        }

        #region Categories method to store
        private void SetContactStatus(Renmenex.Contact.Contact ct, string RegMode)
        {
            // Mode "2" makes the contact pending ("2"); every other mode makes it valid ("3").
            if (RegMode == "2")
                ct.ContactStatus = "2";
            else
                // here for Select one category to register even for DOII(Opt-IN) mode, 
                //In this case normal user will be change to Valid directly
                ct.ContactStatus = "3";
        }

        /// <summary>
        /// Returns the id and topic id of every category topic that is visible on any form, not
        /// only this one; null when the result does not have exactly one table.
        /// </summary>
        private DataTable GetCategoriesTopics()
        {
            DataSet ds;

            string sqlCmd = @"select categories_topics_id cattop_id, fk_topics_id topic_id
                            from NL_Categories_topics
                            where categories_topics_id in (
                                select distinct fk_categories_topics_id from NL_Obj_categories_topics
								where visible = 1
                                )";
            ds = SqlHelper.ExecuteDataset(Renmenex.Contact.DB.Connection, CommandType.Text, sqlCmd);
            if (ds.Tables.Count == 1) return ds.Tables[0]; else return null;
        }

        /// <summary>
        /// Returns the contact's checked, active topic ids as "4,9", with the trailing comma
        /// removed. The SQL builds the list in a 255-character variable, and any exception yields
        /// "".
        /// </summary>
        private string getSubscribedCatTopicList(string contactID)
        {
            try
            {
                string sql = @"DECLARE @tmp AS VARCHAR(255)
							SET @tmp = ''
							SELECT @tmp = @tmp + CAST(fk_categories_topics_id AS VARCHAR(10)) + ',' FROM dbo.NL_CONTACT_CATEGORIES_TOPICS
							WHERE fk_contact_id = @contact_id
								  AND checked = 1
								  AND [status] = 1

							SELECT @tmp";

                SqlParameter p1 = new SqlParameter("@contact_id", contactID);
                object value = SqlHelper.ExecuteScalar(Renmenex.Contact.DB.Connection, CommandType.Text, sql, p1);
                if (value != null)
                {
                    return value.ToString().TrimEnd(new char[] { ',' });
                }
            }
            catch (Exception)
            {
                return "";
            }
            return "";
        }

        /// <summary>
        /// Saves each visible topic contained in CatTopicID, so ",5,8," with visible topics 5, 8
        /// and 11 saves 5 and 8. With individualTopicLanguage "1" and posted languages, one
        /// language row per language is stored first. The checked value is "0" in mode "2" and "1"
        /// otherwise.
        /// </summary>
        private void SubscribeCategories(string doubleOptIn, string contact_ID, string form_ID, bool isUpdateEnrolmentDate)
        {
            DataTable dt = GetCategoriesTopics();
            string catTopic = "," + CatTopicID + ",";
            string cid = "";
            string ctid = "";
            string isSubscribed = "";

            isSubscribed = doubleOptIn == "2" ? "0" : "1";

            foreach (DataRow dr in dt.Rows)
            {
                cid = "," + dr["cattop_id"].ToString() + ",";
                ctid = dr["cattop_id"].ToString();
                if (catTopic.IndexOf(cid) >= 0)
                {
                    if (languageCheckedList != null && languageCheckedList.ContainsKey(ctid) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        // store secondaryTable(Categories_ids_languages_id)
                        SqlParameter[] contactCatTopParams;
                        string[] checkedLng = LanguagesInTopic(ctid);
                        string sqlCmdLng;
                        foreach (string langId in checkedLng)
                        {
                            // save related languages
                            contactCatTopParams = new SqlParameter[6];
                            contactCatTopParams[0] = new SqlParameter("@fk_categories_topics_id", ctid);
                            contactCatTopParams[1] = new SqlParameter("@fk_contact_id", contact_ID);
                            contactCatTopParams[2] = new SqlParameter("@checked", isSubscribed);
                            contactCatTopParams[3] = new SqlParameter("@formID", form_ID);
                            contactCatTopParams[4] = new SqlParameter("@update_date", isUpdateEnrolmentDate ? "1" : "0");
                            contactCatTopParams[5] = new SqlParameter("@fk_cub_languages_id", langId);

                            sqlCmdLng = "NL_SaveContactCategoryTopicSubscribe_Extended";
                            SqlHelper.ExecuteNonQuery(Renmenex.Contact.DB.Connection, CommandType.StoredProcedure, sqlCmdLng, contactCatTopParams);
                        }
                    }
                    SqlParameter[] contactCatTopicParams = new SqlParameter[6];
                    contactCatTopicParams[0] = new SqlParameter("@fk_categories_topics_id", ctid);
                    contactCatTopicParams[1] = new SqlParameter("@fk_contact_id", contact_ID);
                    contactCatTopicParams[2] = new SqlParameter("@checked", isSubscribed);
                    contactCatTopicParams[3] = new SqlParameter("@formID", form_ID);
                    contactCatTopicParams[4] = new SqlParameter("@update_date", isUpdateEnrolmentDate ? "1" : "0");
                    contactCatTopicParams[5] = new SqlParameter("@fk_form_type_id", (int)FormCatType.NlReg);

                    string sqlCmdCtid = "NL_SaveContactCategoryTopicSubscribe";
                    SqlHelper.ExecuteNonQuery(Renmenex.Contact.DB.Connection, CommandType.StoredProcedure, sqlCmdCtid, contactCatTopicParams);
                }
            }
        }
        
        /// <summary>
        /// Refreshes the enrolment dates of the contact's subscriptions through a stored procedure.
        /// </summary>
        private void UpdateEnrolmentDateOfSubscribedItems(string contact_ID)
        {
            string sqlCmd = @"NL_UpdateEnrolmentDate @contact_id";
            SqlParameter contactParam = new SqlParameter("@contact_id", contact_ID);
            SqlHelper.ExecuteNonQuery(Renmenex.Contact.DB.Connection, CommandType.Text, sqlCmd, contactParam);
        }

        // unsubscribe all Categories witdraw "SpecificCategoriesId"
        private void UnsubscribeCategories(bool isDeleteExisting)
        {
            // Every visible topic not selected is unsubscribed, deleted when isDeleteExisting is
            // true. For selected topics with posted languages, languages not posted are deleted or
            // unchecked in the same way, limited to topics visible on this form.
            DataTable dt = GetCategoriesTopics();
            string catTopic = "," + CatTopicID + ",";
            string cid = "";
            string ctid = "";

            foreach (DataRow dr in dt.Rows)
            {
                cid = "," + dr["cattop_id"].ToString() + ",";
                ctid = dr["cattop_id"].ToString();
                if (catTopic.IndexOf(cid) < 0)
                {
                    string sqlCmd = @"NL_ContactCategoryTopicUnSubscription @cattop_id, @contact_id, @form_id, @is_delete";
                    SqlParameter[] unsubscribeParams = new SqlParameter[4];
                    unsubscribeParams[0] = new SqlParameter("@cattop_id", ctid);
                    unsubscribeParams[1] = new SqlParameter("@contact_id", this.Contact.ContactID);
                    unsubscribeParams[2] = new SqlParameter("@form_id", FormID);
                    unsubscribeParams[3] = new SqlParameter("@is_delete", isDeleteExisting ? "1" : "0");
                    SqlHelper.ExecuteNonQuery(Renmenex.Contact.DB.Connection, CommandType.Text, sqlCmd, unsubscribeParams);
                }
                else
                {
                    //unsubscribes not-checked items only
                    if (languageCheckedList != null && languageCheckedList.ContainsKey(ctid) && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                    {
                        // update for languages
                        string ids = languageCheckedList[ctid];
                        SqlParameter[] spParams = new SqlParameter[3];
                        spParams[0] = new SqlParameter("@fk_contact_id", this.Contact.ContactID);
                        spParams[1] = new SqlParameter("@fk_categories_topics_id", ctid);
                        spParams[2] = new SqlParameter("@fk_form_id", FormID);
                        if (ids != string.Empty)
                        {
                            string sqlLng = string.Empty;
                            if (isDeleteExisting)
                            {
                                sqlLng = string.Format(@"DELETE FROM NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES 
	                                  WHERE fk_contact_id = @fk_contact_id
	                                  AND fk_categories_topics_id = @fk_categories_topics_id
	                                  AND fk_CUB_Languages_Id NOT IN ({0}) 
                                      AND fk_categories_topics_id IN (select fk_categories_topics_id from nl_obj_categories_topics
		                                where fk_obj_id = @fk_form_id
		                                and visible = 1
	                                );", Renmenex.Utility.CUDBCheck.__IntArray(ids));
                            }
                            else
                            {
                                sqlLng = string.Format(@"UPDATE NL_CONTACT_CATEGORIES_TOPICS_LANGUAGES 
	                                  SET checked = 0
	                                  WHERE fk_contact_id = @fk_contact_id
	                                  AND fk_categories_topics_id = @fk_categories_topics_id
	                                  AND fk_CUB_Languages_Id NOT IN ({0}) 
                                      AND fk_categories_topics_id IN (select fk_categories_topics_id from nl_obj_categories_topics
		                                where fk_obj_id = @fk_form_id
		                                and visible = 1
	                                );", Renmenex.Utility.CUDBCheck.__IntArray(ids));
                            }
                            SqlHelper.ExecuteNonQuery(Renmenex.Contact.DB.Connection, CommandType.Text, sqlLng, spParams);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// update languageCheckedList dictionaly and CatTopicIds
        /// </summary>
        private void GetCheckedValue()
        {
            // "ccId_ToipcId[value]" + "ccId_ToipcId[value]"
            string[] parameterStrings = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // CatTopicID is wrapped in commas so ids can be searched as ",id,": "5,8" becomes
            // ",5,8," and an empty value becomes ",".
            if (!CatTopicID.EndsWith(",")) CatTopicID += ",";
            if (!CatTopicID.StartsWith(",")) CatTopicID = "," + CatTopicID;

            // Each entry such as "12_3" names a posted language input; the part before "_" is the
            // topic id. A non-empty value "1,2" adds topic 12 to CatTopicID and stores "1,2" for
            // it, a later entry for the same topic overwriting it. An empty value removes the
            // topic unless an earlier entry already gave it languages.
            foreach (string parameter in parameterStrings)
            {
                string keyName = parameter.Replace("[", "");
                string keyValue = Utility.GetFormRequest(keyName, "");
                string[] allParamInKeyname = keyName.Split(new char[] { '_' });

                if (keyValue != string.Empty)
                {
                    if (CatTopicID.IndexOf("," + allParamInKeyname[0] + ",") < 0) CatTopicID = CatTopicID + allParamInKeyname[0] + ",";
                    if (languageCheckedList.ContainsKey(allParamInKeyname[0])) languageCheckedList.Remove(allParamInKeyname[0]);
                    languageCheckedList.Add(allParamInKeyname[0], keyValue);
                }
                else
                {
                    if (CatTopicID.IndexOf("," + allParamInKeyname[0] + ",") >= 0 && !languageCheckedList.ContainsKey(allParamInKeyname[0])) CatTopicID = CatTopicID.Replace("," + allParamInKeyname[0] + ",", ",");
                }
            }
        }

        /// <summary>
        /// Returns the posted language ids of a topic as an array, or an empty array when none were
        /// posted.
        /// </summary>
        private string[] LanguagesInTopic(string topicID)
        {
            if (languageCheckedList.ContainsKey(topicID))
                return languageCheckedList[topicID].Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            else
                return new string[0];
        }

        #region flexible field
        /// <summary>
        /// In flexible mode, reads the form's rows linking topics to mandatory field ids,
        /// restricted to the selected topics when any are selected, then fills
        /// CatSaveMandatoryFormField with their topic ids and MandatoryFormFields with
        /// ",3,7,9,"-style ids. Otherwise the setting CatSaveMandatoryFormField supplies the ids
        /// and MandatoryFormFields is left as it was.
        /// </summary>
        private void InitMandatoryValues()
        {
            string checkCatTopidValue = CatTopicID;
            string formfieldFlexibleCatTopidValue = Renmenex.ContentUpdate.Utility.GetSettingValue("FlexibleMandatoryFormField");

            FlexibleField = formfieldFlexibleCatTopidValue.Equals("1") || formfieldFlexibleCatTopidValue.Equals("true", StringComparison.OrdinalIgnoreCase);

            if (FlexibleField)
            {
                string strSQL = string.Empty;
                List<SqlParameter> paramList = new List<SqlParameter>();
                paramList.Add(new SqlParameter("@fk_form_id", FormID));

                strSQL = @"SELECT [categories_mandatory_formfield_id]
                              ,[fk_categories_topics_id]
                              ,[fk_form_id]
                              ,[formfield_ids]
                      FROM [NL_CATEGORIES_MANDATORY_FORMFIELD]
                      WHERE fk_form_id=@fk_form_id ";

                checkCatTopidValue = Renmenex.Utility.CUDBCheck.__IntArray(checkCatTopidValue);
                if (checkCatTopidValue != string.Empty)
                {
                    strSQL += " AND fk_categories_topics_id IN (" + checkCatTopidValue + ") ";
                }

                DataTable dt = new DataTable();
                DataSet ds = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, strSQL, paramList.ToArray());
                if (ds.Tables.Count > 0) dt = ds.Tables[0];
                CatSaveMandatoryFormField = Array.ConvertAll(dt.Select(), row => row["fk_categories_topics_id"].ToString());

                MandatoryFormFields = ",";
                foreach (DataRow dr in dt.Rows)
                    MandatoryFormFields += dr["formfield_ids"].ToString().Replace(" ", "") + ",";
            }
            else
                CatSaveMandatoryFormField = Renmenex.ContentUpdate.Utility.GetSettingValue("CatSaveMandatoryFormField").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>
        /// Without flexible mode every field counts as required; in flexible mode only a field in
        /// the visible list whose id is in MandatoryFormFields.
        /// </summary>
        private bool FieldIsRequired(string fieldname)
        {
            if (!FlexibleField)
                return true;
            else
            {
                DataRow[] visibleColumns = DSVisibleFields.Tables[0].Select(string.Format("formfield = '{0}'", fieldname));
                if (visibleColumns.Length > 0)
                {
                    string f_field_id = visibleColumns[0]["formfield_id"].ToString();
                    return MandatoryFormFields.IndexOf("," + f_field_id + ",") >= 0;
                }
                else
                    return false;
            }
        }
        #endregion

        /// <summary>
        /// Prefills fields from QueryStringColection using the short_name column as the parameter
        /// name. Text boxes get the raw value; dropdowns and radio lists select the item whose
        /// trimmed value equals the URL-decoded value, ignoring case. Does nothing without a
        /// short_name column or data set.
        /// </summary>
        private void SetDefaultValue(DataSet datasource)
        {
            if (!Renmenex.Contact.Formfield.IsExistedColumnInFormField("short_name")) return;
            if (datasource == null) return;

            string formField = string.Empty;
            string shortName = string.Empty;
            string paramType = string.Empty;

            foreach (DataRow dr in datasource.Tables[0].Rows)
            {
                if (string.IsNullOrEmpty(dr["formfield"].ToString()) || string.IsNullOrEmpty(dr["short_name"].ToString())) continue;

                formField = dr["formfield"].ToString();
                shortName = dr["short_name"].ToString();
                paramType = dr["param_type"].ToString();

                if (QueryStringColection[shortName] == null) continue;

                Control control = this.FindControl("txb" + formField);
                if (control == null) control = this.FindControl("ddl" + formField);
                if (control == null) continue;

                string defaultValue = QueryStringColection[shortName];

                if (control is TextBox)
                {
                    ((TextBox)control).Text = defaultValue;
                }
                else if (control is DropDownList)
                {
                    DropDownList ddl = (DropDownList)control;
                    // param_type "2" means the parameter holds a name, which is turned into the
                    // list's id value before matching.
                    if (paramType == "2") defaultValue = GetIdValueForFormField(formField, defaultValue);

                    foreach (ListItem item in ddl.Items)
                    {
                        if (item.Value.Trim().Equals(HttpUtility.UrlDecode(defaultValue), StringComparison.OrdinalIgnoreCase))
                        {
                            // Clearing the selection first is needed because a DropDownList may
                            // not have two selected items.
                            ddl.SelectedIndex = -1;
                            item.Selected = true;
                            break;
                        }
                    }
                }
                else if (control is RadioButtonList)
                {
                    RadioButtonList rbl = (RadioButtonList)control;
                    foreach (ListItem item in rbl.Items)
                    {
                        if (item.Value.Trim().Equals(HttpUtility.UrlDecode(defaultValue), StringComparison.OrdinalIgnoreCase))
                        {
                            rbl.SelectedIndex = -1;
                            item.Selected = true;
                            break;
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Turns lone "%XX" escapes into characters, so "a%20b" becomes "a b", while runs of
        /// escapes such as "%C3%A4" are left for Server.UrlDecode, which decodes them to "ä". A
        /// space is appended so the look-ahead stays in range and is trimmed off at the end; a "%"
        /// followed by non-hex characters makes int.Parse throw.
        /// </summary>
        private string ReplaceASCIICode(string value)
        {
            if (value.IndexOf("%") < 0) return value;

            value += " ";
            int index = value.IndexOf("%");
            do
            {
                bool nextIsEscape = value.Length > 3 && value.Substring(index + 3, 1) == "%";
                bool previousIsEscape = index >= 3 && value.Substring(index - 3, 1) == "%";
                if (!nextIsEscape && !previousIsEscape)
                {
                    string hex = value.Substring(index + 1, 2);
                    value = value.Substring(0, index) + char.ConvertFromUtf32(int.Parse(hex, NumberStyles.HexNumber)) + value.Substring(index + 3);
                }
                index = value.IndexOf("%", index + 1);
            }
            while (index > 0 && index < value.Length - 3);

            return Server.UrlDecode(value.Trim());
        }

        /// <summary>
        /// Resolves a display name to the id of the lookup table behind a dropdown field; an
        /// unlisted field gives "".
        /// </summary>
        private string GetIdValueForFormField(string formField, string valueToCompare)
        {
            string id = string.Empty;
            switch (formField)
            {
                case "PositionID":
                    id = Utility.GetTableKeyByName("NL_POSITION", "position_name", "position_id", valueToCompare);
                    break;
                case "JobID":
                    id = Utility.GetTableKeyByName("NL_JOB", "job", "job_id", valueToCompare);
                    break;
                case "BranchID":
                    id = Utility.GetTableKeyByName("NL_BRANCH", "branch", "branch_id", valueToCompare);
                    break;
                case "EmployeeID":
                    id = Utility.GetTableKeyByName("NL_EMPLOYEES", "employees", "employees_id", valueToCompare);
                    break;
                case "DepartementID":
                    id = Utility.GetTableKeyByName("NL_DEPARTEMENT", "departement", "departement_id", valueToCompare);
                    break;
                case "SexID":
                    id = Utility.GetTableKeyByName("NL_SEX", "sex", "sex_id", valueToCompare);
                    break;
                case "MaritalStatusID":
                    id = Utility.GetTableKeyByName("NL_MARITALSTATUS", "marital_status", "marital_status_id", valueToCompare);
                    break;
                case "CountryCode":
                    id = Utility.GetTableKeyByName("NL_COUNTRY", "country", "country_id", valueToCompare);
                    break;
                case "LanguageID":
                    id = Utility.GetTableKeyByName("_CUB_LANGUAGES_NAME", "name", "fk_CUB_Languages_Id", valueToCompare);
                    break;
                case "MailFormatID":
                    id = Utility.GetTableKeyByName("NL_MAILFORMAT", "mailformat", "mailformat_id", valueToCompare);
                    break;
                case "ContactStatus":
                    id = Utility.GetTableKeyByName("NL_CONTACTSTATUS", "contactstatus", "contactstatus_id", valueToCompare);
                    break;
                case "adrRegionID":
                    id = Utility.GetTableKeyByName("NL_REGION", "region", "region_id", valueToCompare);
                    break;
                case "adrDistrictID":
                    id = Utility.GetTableKeyByName("NL_DISTRICT", "district", "district_id", valueToCompare);
                    break;
                case "adrSupplementID1":
                    id = Utility.GetTableKeyByName("NL_SUPPLEMENT1", "supplement", "supplement_id", valueToCompare);
                    break;
                case "adrSupplementID2":
                    id = Utility.GetTableKeyByName("NL_SUPPLEMENT2", "supplement", "supplement_id", valueToCompare);
                    break;
                case "adrSupplementID3":
                    id = Utility.GetTableKeyByName("NL_SUPPLEMENT3", "supplement", "supplement_id", valueToCompare);
                    break;
                case "adrSupplementID4":
                    id = Utility.GetTableKeyByName("NL_SUPPLEMENT4", "supplement", "supplement_id", valueToCompare);
                    break;
                case "InvestorTypeID":
                    id = Utility.GetTableKeyByName("NL_INVESTORTYPE", "investorType", "investorType_Id", valueToCompare);
                    break;
            }
            return id;
        }

        /// <summary>
        /// Not cached: each access loads the form's address container again. Any non-empty
        /// UseChangeRequestApproval value means true, and a failing lookup means false.
        /// </summary>
        private bool UseChangeRequestApproval
        {
            get
            {
                Container CUContainer = new Container();
                CUContainer.LanguageCode = FormLang;
                CUContainer.LoadByName("nl_address_B_" + FormID.ToString());
                try
                {
                    if (CUContainer.Fields["UseChangeRequestApproval"].Value != "")
                    {
                        return true;
                    }
                }
                catch { }
                return false;
            }
        }

        #region Easy to use - Application options
        /// <summary>
        /// Cached after the first read; "true" or "1" enables per-field validation.
        /// </summary>
        private bool IsValidationForEachField
        {
            get
            {
                if (!validationForEachField.HasValue)
                {
                    Container CUContainer = new Container() { LanguageCode = FormLang };
                    CUContainer.LoadByName("nl_address_B_" + FormID);
                    if (CUContainer.Fields["IsValidationForEachField"].Value == "true" || CUContainer.Fields["IsValidationForEachField"].Value == "1")
                        validationForEachField = true;
                    else
                        validationForEachField = false;
                }
                return validationForEachField.Value;
            }
        }

        /// <summary>
        /// Cached only when non-empty, so an empty configured message makes every access load the
        /// container again.
        /// </summary>
        private string DefaultRequiredFieldMessage
        {
            get
            {
                if (string.IsNullOrEmpty(defaultRequiredFieldMessage))
                {
                    Container CUContainer = new Container() { LanguageCode = FormLang };
                    CUContainer.LoadByName("nl_address_B_" + FormID);
                    defaultRequiredFieldMessage = CUContainer.Fields["FieldIsRequiredLabel"].Value;
                }
                return defaultRequiredFieldMessage;
            }
        }

        /// <summary>
        /// Replaces the summary with inline messages: for each obligatory field that has a row, an
        /// input and a standard required validator, the standard one is hidden and a server-side
        /// validator is inserted at the start of the row. Email also gets its own pattern
        /// validator. Client script is enabled only in advisor mode.
        /// </summary>
        private void SetupValidationForEachField(int formId)
        {
            if (!IsValidationForEachField) return;

            ValidationSummary1.Enabled = false;
            DataSet dsObligatoryFields = Formfield.ObligatoryFields(formId);

            if (dsObligatoryFields.Tables.Count > 0 && dsObligatoryFields.Tables[0].Rows.Count > 0)
            {
                // Only fields obligatory by configuration are covered; fields made mandatory by
                // topics get their validators from AddFlexibleValidator.
                dsObligatoryFields.Tables[0].DefaultView.RowFilter = "obligatory=1";
                foreach (DataRowView drv in dsObligatoryFields.Tables[0].DefaultView)
                {
                    string fieldName = drv["formfield"].ToString();
                    string controllName = fieldName;
                    if (_isPostalCitySeparated)
                    {
                        if (("row" + controllName).Equals("rowPostalCode", StringComparison.CurrentCultureIgnoreCase)
                        || ("row" + controllName).Equals("rowCity", StringComparison.CurrentCultureIgnoreCase))
                        {
                            controllName = controllName + "1";
                        }
                    }

                    Control rowControl = this.FindControl("row" + controllName);
                    // In the combined layout postal code and city share a row, so the validators
                    // go into their own divCity and divPostalCode elements.
                    if ((controllName.Equals("City", StringComparison.CurrentCultureIgnoreCase) || controllName.Equals("PostalCode", StringComparison.CurrentCultureIgnoreCase)) && !_isPostalCitySeparated)
                    {
                        if (controllName.Equals("City", StringComparison.CurrentCultureIgnoreCase))
                        {
                            rowControl = this.FindControl("divCity");
                        }
                        else
                        {
                            rowControl = this.FindControl("divPostalCode");
                        }
                    }

                    WebControl txbControl = FindControl("txb" + controllName) as WebControl ?? FindControl("ddl" + controllName) as WebControl;

                    if (rowControl != null && txbControl != null)
                    {
                        string controlIdToValidate = txbControl.ID;

                        RequiredFieldValidator rfv = FindControl("rfv" + controllName) as RequiredFieldValidator;
                        if (rfv != null)
                        {
                            rfv.Enabled = false;
                            rfv.Visible = false;

                            RequiredFieldValidator validator = new RequiredFieldValidator()
                            {
                                EnableClientScript = false,
                                ErrorMessage = ValLabelling.GetString(fieldName, DefaultRequiredFieldMessage),
                                CssClass = "ErrorMsg " + fieldName,
                                ControlToValidate = controlIdToValidate,
                                Display = ValidatorDisplay.Dynamic,
                                ForeColor = System.Drawing.Color.Empty
                            };

                            if (EnableEmailSearch) validator.EnableClientScript = true;

                            rowControl.Controls.AddAt(0, validator);
                        }

                        if (fieldName.Equals("email", StringComparison.CurrentCultureIgnoreCase))
                        {
                            RegularExpressionValidator rev = FindControl("rev" + controllName) as RegularExpressionValidator;
                            if (rev != null)
                            {
                                rev.Enabled = false;
                                rev.Visible = false;
                            }

                            RegularExpressionValidator revValidator = new RegularExpressionValidator()
                            {
                                EnableClientScript = false,
                                ControlToValidate = controlIdToValidate,
                                CssClass = "ErrorMsg " + fieldName,
                                ErrorMessage = ValLabelling.GetString(fieldName, DefaultRequiredFieldMessage),
                                ValidationExpression = @"^([a-zA-Z0-9_\-\&amp;\.]+)@((\[[0-9]{1,3}\.[0-9]{1,3}\.[0-9]{1,3}\.)|(([a-zA-Z0-9\-]+\.)+))([a-zA-Z]{2,})(\]?)$",
                                Display = ValidatorDisplay.Dynamic,
                                ForeColor = System.Drawing.Color.Empty,
                            };

                            if (EnableEmailSearch) revValidator.EnableClientScript = true;

                            rowControl.Controls.AddAt(1, revValidator);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Adds an inline required validator for one field when per-field validation is on. City
        /// and postal code always use their "1" row and box, in either layout.
        /// </summary>
        private void AddFlexibleValidator(string rowName)
        {
            if (!IsValidationForEachField) return;

            string fieldName = rowName;

            if (rowName == "City") rowName = "City1";
            if (rowName == "PostalCode") rowName = "PostalCode1";

            Control rowControl = this.FindControl("row" + rowName);
            TextBox txt = FindControl("txb" + rowName) as TextBox;
            if (rowControl != null && txt != null)
            {
                RequiredFieldValidator validator = new RequiredFieldValidator()
                {
                    EnableClientScript = false,
                    ErrorMessage = ValLabelling.GetString(fieldName, DefaultRequiredFieldMessage),
                    CssClass = "ErrorMsg " + fieldName,
                    ControlToValidate = txt.ID,
                    ForeColor = System.Drawing.Color.Empty,
                };
                rowControl.Controls.AddAt(0, validator);
            }
        }

        private bool UsePlaceHolderForTextField
        {
            get
            {
                if (!placeHolderForTextField.HasValue)
                {
                    Container CUContainer = new Container() { LanguageCode = FormLang };
                    CUContainer.LoadByName("nl_address_B_" + FormID);
                    if (CUContainer.Fields["UsePlaceHolderForTextField"].Value == "true"
                        || CUContainer.Fields["UsePlaceHolderForTextField"].Value == "1")
                        placeHolderForTextField = true;
                    else
                        placeHolderForTextField = false;
                }
                return placeHolderForTextField.Value;
            }
        }

        /// <summary>
        /// Cached id of the category that requires the country confirmation, read from the
        /// categories container; empty means off.
        /// </summary>
        private string CountryConfirmCatId
        {
            get
            {
                if (countryConfirmCatId == null)
                {
                    Container CUContainer = new Container() { LanguageCode = FormLang };
                    CUContainer.LoadByName("nl_categories_B_" + FormID);
                    countryConfirmCatId = CUContainer.Fields["CountryConfirmCatId"].Value;
                }
                return countryConfirmCatId;
            }
        }

        /// <summary>
        /// Cached; "true" or "1" shows the salutation as radio buttons, a choice Page_Init and
        /// InitLists act on.
        /// </summary>
        private bool UseRadioForSalutation
        {
            get
            {
                if (!radioForSalutation.HasValue)
                {
                    Container CUContainer = new Container() { LanguageCode = FormLang };
                    CUContainer.LoadByName("nl_address_B_" + FormID);
                    if (CUContainer.Fields["UseRadioForSalutation"].Value == "true"
                        || CUContainer.Fields["UseRadioForSalutation"].Value == "1")
                        radioForSalutation = true;
                    else
                        radioForSalutation = false;
                }
                return radioForSalutation.Value;
            }
        }
        #endregion

        /// <summary>
        /// Reads the salutation from the radio list when it is in use, otherwise from the dropdown;
        /// with nothing selected it returns "1".
        /// </summary>
        private string GetSalutationId()
        {
            if (UseRadioForSalutation)
            {
                RadioButtonList rdbSalutationID = rowSalutationID.FindControl("ddlSalutationID") as RadioButtonList;
                if (rdbSalutationID != null)
                {
                    return rdbSalutationID.SelectedIndex < 0 ? "1" : rdbSalutationID.SelectedItem.Value;
                }
            }

            return ddlSalutationID.SelectedIndex < 0 ? "1" : ddlSalutationID.SelectedItem.Value;
        }

        #endregion

        #endregion

        /// <summary>
        /// Advisor email lookup. Exactly one match loads that contact, pending ones only when
        /// allowed, fills the form and categories, and shows pending details; zero or several
        /// matches mark the search row as failed and clear the form with an empty contact. All
        /// success messages are hidden afterwards.
        /// </summary>
        protected void butSearch_OnClick(object sender, EventArgs e)
        {
            string TMPContactEmail = txtEmailSearch.Text;
            Renmenex.Contact.Contact tmpContact = new Renmenex.Contact.Contact();

            DataSet ds = tmpContact.SearchByEmail(TMPContactEmail);
            if (ds != null && ds.Tables[0] != null && ds.Tables[0].Rows.Count == 1)
            {
                ScriptPostSearch.Text = "";

                string contactId = ds.Tables[0].Rows[0]["contact_id"].ToString();

                if (allowPendingContacts)
                {
                    tmpContact.Load(contactId, "2");
                }
                else
                {
                    tmpContact.Load(contactId);
                }

                hdSelectedEmail.Value = tmpContact.Email;
                txtEmailSearch.Text = "";
                setFormContent(tmpContact);

                ((ObjCategories)ObjCategories1).CatTopicsID = "0";
                ((ObjCategories)ObjCategories1).ContactID = contactId;
                ((ObjCategories)ObjCategories1).FormLabel = FormLabel;
                ((ObjCategories)ObjCategories1).FormLang = FormLang;
                ((ObjCategories)ObjCategories1).ForNlRegInternal = EnableEmailSearch;
                ((ObjCategories)ObjCategories1).DisabledChecked = CULabelling.Fields["Disabled"].Value != string.Empty;
                ((ObjCategories)ObjCategories1).InitCategories();

                if (tmpContact.ContactStatus == "2")
                {
                    txtPendingContactSubscriptionDate.Text = tmpContact.SubscriberDate;
                    lbAdvisor_PendingContactInfoLabel.Visible = true;
                    // "[ContactSubscribeDate]" in the configured message is replaced by the
                    // contact's subscription date.
                    lbAdvisor_PendingContactInfoLabel.InnerHtml = ltModalConfirm.Text.Replace("[ContactSubscribeDate]", tmpContact.SubscriberDate);
                    rowPendingContactHeader.Visible = true;

                    if (EnableAutoScroll)
                        // Pending users scroll to subscription date
                        ScriptPostSearch.Text = string.Format("<script> $(document).ready(function() {{var $targetElm = $('#{0}'); $('html, body').animate({{scrollTop: $targetElm.offset().top + 'px'}}, 'fast');}});</script>", cContentLeft.ClientID);
                }
                else
                {
                    // Normal users scroll to salutation
                    rowPendingContactHeader.Visible = rowPendingContactSubscriptionDate.Visible = false;
                    // Scrolls to the salutation control by a fixed client ID, which matches only
                    // when this control's instance ID produces that prefix.
                    if (EnableAutoScroll)
                        ScriptPostSearch.Text = string.Format("<script> $(document).ready(function() {{var $targetElm = $('#{0}'); $('html, body').animate({{scrollTop: $targetElm.offset().top + 'px'}}, 'fast');}});</script>", @"NLRegistration1_ddlSalutationID");
                }

                // hide error msg
                spanEmailCheckError.Visible = false;
                // Removes a previous error class from the search row on the client.
                ScriptPostSearch.Text += "<script>$('#" + liEmailCheck.ClientID + "').removeClass('ErrorLine')</script>";
            }
            else
            {
                ScriptPostSearch.Text = "<script>$('#" + liEmailCheck.ClientID + "').addClass('ErrorLine')</script>";
                spanEmailCheckError.Visible = true;

                // reset form
                hdSelectedEmail.Value = "";
                setFormContent(tmpContact);

                ((ObjCategories)ObjCategories1).CatTopicsID = "0";
                ((ObjCategories)ObjCategories1).ContactID = "";
                ((ObjCategories)ObjCategories1).FormLabel = FormLabel;
                ((ObjCategories)ObjCategories1).FormLang = FormLang;
                ((ObjCategories)ObjCategories1).ForNlRegInternal = EnableEmailSearch;
                ((ObjCategories)ObjCategories1).InitCategories();
            }

            titleSaveSuccessReset.Visible = false;
            titleSaveSuccess.Visible = false;
            titleSaveUnSuccess.Visible = false;
        }

        /// <summary>
        /// Copies a contact into the form controls, the reverse of setContact; passing an empty
        /// contact clears the form. The parameter hides the Contact field.
        /// </summary>
        private void setFormContent(Renmenex.Contact.Contact Contact)
        {
            if (ddlSalutationID.Items.FindByValue(Contact.SalutationID) != null)
                ddlSalutationID.Items.FindByValue(Contact.SalutationID).Selected = true;
            if (UseRadioForSalutation)
            {
                RadioButtonList rdbSalutationID = rowSalutationID.FindControl("ddlSalutationID") as RadioButtonList;
                if (rdbSalutationID != null)
                {
                    rdbSalutationID.SelectedValue = Contact.SalutationID;
                }
            }
            DropdownSelectByValue(ddlTitleID, Contact.TitleID);
            txbSurName.Text = Contact.SurName;
            txbFirstName.Text = Contact.FirstName;

            txbCompany.Text = Contact.Company;

            DropdownSelectByValue(ddlPositionID, Contact.PositionID);
            DropdownSelectByValue(ddlJobID, Contact.JobID);
            DropdownSelectByValue(ddlBranchID, Contact.BranchID);
            DropdownSelectByValue(ddlInvestorTypeID, Contact.InvestorTypeID);
            DropdownSelectByValue(ddlEmployeeID, Contact.EmployeeID);
            DropdownSelectByValue(ddlDepartementID, Contact.DepartementID);

            txbDateOfBirth.Text = Contact.DateOfBirth;
            txbCompanyFormation.Text = Contact.CompanyFormation;

            DropdownSelectByValue(ddlSexID, Contact.SexID);
            DropdownSelectByValue(ddlMaritalStatusID, Contact.MaritalStatusID);
            txbadrMiddleName.Text = Contact.Middlename;
            txbadrJob_position.Text = Contact.JobPosition;
            txbadrJob.Text = Contact.Job;
            txbadrBranch.Text = Contact.Branch;
            txbadrEmployee.Text = Contact.Employee;
            txbadrDepartement.Text = Contact.Departement;

            txbAddress1.Text = Contact.Address1;
            txbAddress2.Text = Contact.Address2;
            txbPostBox.Text = Contact.PostBox;
            DropdownSelectByValue(ddlCountryCode, Contact.CountryCode);

            if (_isPostalCitySeparated)
            {
                txbPostalCode1.Text = Contact.PostalCode;
                txbCity1.Text = Contact.City;
            }
            else
            {
                txbPostalCode.Text = Contact.PostalCode;
                txbCity.Text = Contact.City;
            }

            txbRegion.Text = Contact.Region;
            DropdownSelectByValue(ddladrRegionID, Contact.RegionID);

            txbadrDistrict.Text = Contact.District;
            DropdownSelectByValue(ddladrDistrictID, Contact.DistrictID);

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

            txbPassword.Text = Contact.Password;

            DropdownSelectByValue(ddlLanguageID, Contact.LanguageID);
            DropdownSelectByValue(ddlMailFormatID, Contact.MailFormatID);
            txbComment.Text = Contact.Comment;

            //input fields 5xAddress
            txbadrSupplement1.Text = Contact.Supplement1;
            txbadrSupplement2.Text = Contact.Supplement2;
            txbadrSupplement3.Text = Contact.Supplement3;
            txbadrSupplement4.Text = Contact.Supplement4;
            txbadrSupplement5.Text = Contact.Supplement5;

            DropdownSelectByValue(ddladrSupplementID1, Contact.Supplement1ID);
            DropdownSelectByValue(ddladrSupplementID2, Contact.Supplement2ID);
            DropdownSelectByValue(ddladrSupplementID3, Contact.Supplement3ID);
            DropdownSelectByValue(ddladrSupplementID4, Contact.Supplement4ID);

            ckbTrackingConfirmation.Checked = Contact.TrackingConfirmation.HasValue ? Contact.TrackingConfirmation.Value : false;
        }

        /// <summary>
        /// Clears the current selection first, since a DropDownList may not have two selected
        /// items; a value not in the list leaves nothing selected.
        /// </summary>
        private void DropdownSelectByValue(DropDownList ddl, string selectedValue)
        {
            ddl.SelectedIndex = -1;
            ListItem li = ddl.Items.FindByValue(selectedValue);
            if (li != null) li.Selected = true;
        }

        /// <summary>
        /// Saves the category topic subscriptions of an existing contact in advisor mode
        /// </summary>
        /// <param name="contactId">ContactId of the contact</param>
        /// <param name="categoryTopicIds">list of CategoriesTopicsId of the contact's topics</param>
        /// <param name="formId">id of the form</param>
        private void NLRegInternalSubscribeUnsubscribe(string contactId, string categoryTopicIds, string formId)
        {
            // Unparsable ids become 0, and any exception is only written to debug output, so a
            // failed save does not stop the handler.
            try
            {
                Int32 catId = 0;
                Int32.TryParse(contactId, out catId);
                
                Int32 fId = 0;
                Int32.TryParse(formId, out fId);
                
                SqlParameter[] spParams = new SqlParameter[3];

                spParams[0] = new SqlParameter("@contactId", SqlDbType.Int) { SqlValue = catId };
                spParams[1] = new SqlParameter("@categoryTopicIds", SqlDbType.VarChar,200) { SqlValue = categoryTopicIds };
                spParams[2] = new SqlParameter("FormId", SqlDbType.Int) { SqlValue = fId };
                Renmenex.Contact.DB.ExecuteNonQuerySP("udsp_NL_SaveContactCategoryTopicInternal", spParams);
            }
            catch (Exception ex)
            {
                Debug.Write("NLRegInternalSubscribeUnsubscribe: {0}", ex.Message);
            }
        }

        private string GetCurrentURL()
        {
            Regex path = new Regex("/[a-z0-9]+.aspx", RegexOptions.IgnoreCase);
            string URL = Request.Url.ToString();
            Match m = path.Match(URL);
            if (m.Success)
            {
                URL = URL.Substring(0, m.Index + 1);
            }
            else
            {
                string basePath = Request.Url.GetLeftPart(UriPartial.Path);
                URL = basePath.Substring(0, basePath.LastIndexOf('/') + 1);
            }
            return URL;
        }

        /// <summary>
        /// Resends the activation mail to the pending contact picked by the earlier search:
        /// refreshes its enrolment date, sends the E template, refills the form and categories,
        /// then shows only the confirmation message.
        /// </summary>
        protected void butSend_DoiMail_Yes_OnClick(object sender, EventArgs e)
        {
            string TMPContactEmail = hdSelectedEmail.Value;
            Renmenex.Contact.Contact tmpContact = new Renmenex.Contact.Contact();

            DataSet ds = tmpContact.SearchByEmail(TMPContactEmail);
            if (ds != null && ds.Tables[0] != null && ds.Tables[0].Rows.Count == 1)
            {
                string contactId = ds.Tables[0].Rows[0]["contact_id"].ToString();

                tmpContact.Load(contactId, "2");
                this.Contact = tmpContact;

                this.UtilityCheck.UpdateDateEnrolment(this.Contact.ContactID);

                BuildEmail("nl_registration_E_" + FormLabel, false);

                if (tmpContact.ContactStatus == "2")
                {
                    txtPendingContactSubscriptionDate.Text = tmpContact.SubscriberDate;
                }
                rowPendingContactHeader.Visible = rowPendingContactSubscriptionDate.Visible = true;

                setFormContent(tmpContact);

                ((ObjCategories)ObjCategories1).CatTopicsID = "0";
                ((ObjCategories)ObjCategories1).ContactID = contactId;
                ((ObjCategories)ObjCategories1).FormLabel = FormLabel;
                ((ObjCategories)ObjCategories1).FormLang = FormLang;
                ((ObjCategories)ObjCategories1).ForNlRegInternal = EnableEmailSearch;
                ((ObjCategories)ObjCategories1).DisabledChecked = CULabelling.Fields["Disabled"].Value != string.Empty;
                ((ObjCategories)ObjCategories1).InitCategories();

                Container container = new Container();
                container.LoadByName("customeradvisor_k_" + FormLabel);

                litSendDoiEmailSuccess.Text = HttpUtility.HtmlDecode(Utility.EditorReplaceUmlaut(container.Fields["advisor_ConfirmSendActivationLink"].Value, true));
                titleSendDoiEmailSuccess.Visible = true;
                cEmailSearch.Visible = false;
                cContentLeft.Visible = false;
                cContentRight.Visible = false;
            }
        }

        #region Optionally fields setting
        /// <summary>
        /// Builds the optional-field and data-protection settings from their two form containers in
        /// FormLang. A collapsed setting pre-checks the collapse checkbox.
        /// </summary>
        private void SetupOptionalFields(int formID, int formLang)
        {
            Container container = new Container() { LanguageCode = FormLang };
            container.LoadByName("nl_registration_optional_" + FormID.ToString());

            this.OptionallyFieldsSetting = new OptionallyFieldsSetting(container);

            if (this.OptionallyFieldsSetting.Collapsed)
            {
                ckbOptionallyCollapsed.Checked = true;
            }

            container.LoadByName("nl_registration_data_security_protection_" + FormID.ToString());
            this.DataSecurityProtection = new DataSecurityProtection(container);
        }

        /// <summary>
        /// When the optional area is configured as collapsible, every required validator inside it
        /// is enabled only while the collapse checkbox is unchecked, so collapsed optional fields
        /// are not required.
        /// </summary>
        private void CheckOptionallyCollapsedStatus()
        {
            if (this.OptionallyFieldsSetting.Collapsed)
            {
                var allRequiredFieldValidators = GetControlListExt.GetControlList<RequiredFieldValidator>(this.optionalContainer.Controls);

                foreach (var validator in allRequiredFieldValidators)
                {
                    validator.Enabled = !ckbOptionallyCollapsed.Checked;
                }
            }
        }
        #endregion
    }
}
