/*
 * Drives a pop-up form that edits one selection criterion, of address, category or newsletter
 * type, and returns the result to the opener window as script. On first load it splits the
 * pipe-delimited `values` query string into 22 segments and binds cascading dropdown lists from
 * Renmenex.Contact.Condition for each criterion type. It then replays the stored choices into
 * those lists, parents before children. Selection-changed handlers rebuild the downstream lists,
 * and one shared set of validators is pointed at whichever value box is current. On save, the
 * selected ids and the entered value are merged with the untouched query segments into JavaScript
 * held in JavascriptCode, and CheckPermission locks, unlocks or closes the form on every request
 * according to the user's AdditionalSelection level.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;

namespace Renmenex.Contact.UI.Address
{
    /// <summary>
    /// Code-behind whose protected control fields are wired by ID to the page markup. The string
    /// IDs given below to ControlToValidate and to FindControl in CheckPermission must match those
    /// same control IDs.
    /// </summary>
    public class SelectionCriteria : System.Web.UI.Page
    {
        /// <summary>
        /// Script text built on the server: SetParentWindow fills it on a valid save, and
        /// CheckPermission sets it to close the window for level 0. As a plain field it starts
        /// empty on every request.
        /// </summary>
        public string JavascriptCode = string.Empty;

        #region "Member"
        /// <summary>
        /// Backing fields for the 22 segments of the `values` query string. Only GetDefaultValue
        /// fills them, and only on first load, so they are empty again on every postback;
        /// fk_NL_SELECTION_DEFINITION_id is the one value that survives.
        /// </summary>
        private string _ConditionInPanel = string.Empty;
        private string _ConditionOutPanel = string.Empty;
        private string _fk_categories_id = string.Empty;
        private string _fk_categories_topics_id = string.Empty;
        private string _fk_CUB_sys_ConditionField_id = string.Empty;
        private string _fk_CUB_sys_ConditionFunction_id = string.Empty;
        private string _fk_obj_id_Newsletter = string.Empty;
        private string _fk_obj_id_NewsletterOutbox = string.Empty;
        private string _fk_obj_id_NewsletterTemplate = string.Empty;
        private string _Hide = string.Empty;
        private string _nl_OBJ_SelectionDefinition_id = string.Empty;
        private string _Panel_Id = string.Empty;
        private string _Panel_Id_Parent = string.Empty;
        private string _Position_Id = string.Empty;
        private string _searchValue_number = string.Empty;
        private string _searchValue_Text = string.Empty;
        private string _searchValue_Date = string.Empty;
        private string _Selectionfield_type = string.Empty;
        private string _fk_newsletter_id = string.Empty;
        private string _fk_obj_link_id = string.Empty;
        private string _fk_obj_link_name = string.Empty;
        #endregion

        #region "Property"
        public string ConditionInPanel
        {
            get { return _ConditionInPanel; }
            set { _ConditionInPanel = value; }
        }

        public string ConditionOutPanel
        {
            get { return _ConditionOutPanel; }
            set { _ConditionOutPanel = value; }
        }

        public string fk_categories_id
        {
            get { return _fk_categories_id; }
            set { _fk_categories_id = value; }
        }

        public string fk_categories_topics_id
        {
            get { return _fk_categories_topics_id; }
            set { _fk_categories_topics_id = value; }
        }

        public string fk_CUB_sys_ConditionField_id
        {
            get { return _fk_CUB_sys_ConditionField_id; }
            set { _fk_CUB_sys_ConditionField_id = value; }
        }

        public string fk_CUB_sys_ConditionFunction_id
        {
            get { return _fk_CUB_sys_ConditionFunction_id; }
            set { _fk_CUB_sys_ConditionFunction_id = value; }
        }

        /// <summary>
        /// Kept in ViewState rather than a field because GetAddressField, GetCategory,
        /// BindCatTopic, GetNewsletterOutbox and BindNewsletterTemplate also need it on postbacks,
        /// when GetDefaultValue does not run. A missing entry reads as an empty string, so every
        /// int.TryParse on it fails and those lookups are skipped.
        /// </summary>
        public string fk_NL_SELECTION_DEFINITION_id
        {
            get
            {
                object val = this.ViewState["_fk_NL_SELECTION_DEFINITION_id"];
                return val == null ? "" : val.ToString().Trim();
            }
            set { this.ViewState["_fk_NL_SELECTION_DEFINITION_id"] = value; }
        }

        public string fk_obj_id_Newsletter
        {
            get { return _fk_obj_id_Newsletter; }
            set { _fk_obj_id_Newsletter = value; }
        }

        public string fk_obj_id_NewsletterOutbox
        {
            get { return _fk_obj_id_NewsletterOutbox; }
            set { _fk_obj_id_NewsletterOutbox = value; }
        }

        public string fk_obj_id_NewsletterTemplate
        {
            get { return _fk_obj_id_NewsletterTemplate; }
            set { _fk_obj_id_NewsletterTemplate = value; }
        }

        public string Hide
        {
            get { return _Hide; }
            set { _Hide = value; }
        }

        public string nl_OBJ_SelectionDefinition_id
        {
            get { return _nl_OBJ_SelectionDefinition_id; }
            set { _nl_OBJ_SelectionDefinition_id = value; }
        }

        public string Panel_Id
        {
            get { return _Panel_Id; }
            set { _Panel_Id = value; }
        }

        public string Panel_Id_Parent
        {
            get { return _Panel_Id_Parent; }
            set { _Panel_Id_Parent = value; }
        }

        public string Position_Id
        {
            get { return _Position_Id; }
            set { _Position_Id = value; }
        }

        public string searchValue_number
        {
            get { return _searchValue_number; }
            set { _searchValue_number = value; }
        }

        public string searchValue_Text
        {
            get { return _searchValue_Text; }
            set { _searchValue_Text = value; }
        }

        public string searchValue_Date
        {
            get { return _searchValue_Date; }
            set { _searchValue_Date = value; }
        }

        public string Selectionfield_type
        {
            get { return _Selectionfield_type; }
            set { _Selectionfield_type = value; }
        }

        public string fk_newsletter_id
        {
            get { return _fk_newsletter_id; }
            set { _fk_newsletter_id = value; }
        }

        public string fk_obj_link_id
        {
            get { return _fk_obj_link_id; }
            set { _fk_obj_link_id = value; }
        }

        public string fk_obj_link_name
        {
            get { return _fk_obj_link_name; }
            set { _fk_obj_link_name = value; }
        }
        #endregion

        /// <summary>
        /// UI language id passed to the labelling engine and to every Condition lookup; it stays 0
        /// when reading the identity throws.
        /// </summary>
        protected int MaskLanguage;
        /// <summary>
        /// Created once per request in Page_Load before any binding; all label, item and validator
        /// texts come from it.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;

        #region "Controls"
        protected HtmlHead Head1;
        protected HtmlForm form1;
        protected Renmenex.ContentUpdate.UI.EditorControls.TabBar MaskTabbar1;
        protected HtmlGenericControl divGroups;
        protected Label lblCriteriaType;
        protected DropDownList ddlCriteriaType;
        protected Panel pnlAddress;
        protected HtmlGenericControl divGroupTitleAddressBasicSelection;
        protected Label lblAddressField;
        protected DropDownList ddlAddressField;
        protected HtmlGenericControl divGroupTitleAddressSelectionParameter;
        protected Label lblAddressCondition;
        protected DropDownList ddlAddressCondition;
        protected Label lblAddressValue;
        protected DropDownList ddlAddressValue;
        protected TextBox txtAddressValue;
        protected Panel pnlCategory;
        protected HtmlGenericControl divGroupTitleCategoryBasicSelection;
        protected Label lblCategory;
        protected DropDownList ddlCategory;
        protected Label lblCatTopic;
        protected DropDownList ddlCatTopic;
        protected HtmlGenericControl divGroupTitleCategorySelectionParameter;
        protected Label lblCategoryField;
        protected DropDownList ddlCategoryField;
        protected Label lblCategoryCondition;
        protected DropDownList ddlCategoryCondition;
        protected Label lblCategoryValue;
        protected DropDownList ddlCategoryValue;
        protected TextBox txtCategoryValue;
        protected Panel pnlNewsletter;
        protected HtmlGenericControl divGroupTitleNewsletterBasicSelection;
        protected Label lblNewsletterOutbox;
        protected DropDownList ddlNewsletterOutbox;
        protected Label lblNewsletterTemplate;
        protected DropDownList ddlNewsletterTemplate;
        protected Label lblNewsletter;
        protected DropDownList ddlNewsletter;
        protected Label lblLink;
        protected DropDownList ddlLink;
        protected HtmlGenericControl divGroupTitleNewsletterSelectionParameter;
        protected Label lblNewsletterField;
        protected DropDownList ddlNewsletterField;
        protected Label lblNewsletterCondition;
        protected DropDownList ddlNewsletterCondition;
        protected Label lblNewsletterValue;
        protected DropDownList ddlNewsletterValue;
        protected TextBox txtNewsletterValue;
        /// <summary>
        /// One validator set serves all three panels. Each Bind*Value method switches them all off
        /// and then points ControlToValidate at its own text box, so whichever binder ran last
        /// decides what is validated on save.
        /// </summary>
        protected RequiredFieldValidator vldRequire;
        protected RegularExpressionValidator vldDate;
        protected CompareValidator vldInt;
        protected RegularExpressionValidator vldNumber;
        protected RegularExpressionValidator vldBit;
        protected RegularExpressionValidator vldBirthDay;
        protected Button btnSave;
        protected HtmlInputButton btnDelete;
        protected HtmlInputButton btnCancel;
        #endregion

        #region "Web Control ActionEvent"
        /// <summary>
        /// Runs on every request. Labels and button scripts are set each time, data binding and
        /// replay of stored values happen only on first load, and the permission check comes last
        /// so it overrides the enabled and visible states the binding steps leave behind.
        /// </summary>
        protected void Page_Load(object sender, System.EventArgs e)
        {
            // initializing var
            MaskLanguage = 0;
            try
            {
                // An exception from the identity lookup is swallowed, so the page still renders
                // with language 0.
                MaskLanguage = ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
            }

            // Labelling from iLabel
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            // Must run before BindCriteriaType and the value dropdown binders because they read
            // item texts from CULabelling.
            this.Labelling();

            // init tabbar
            MaskTabbar1.AddTab(CULabelling.getString("SelectionDefinitionLabel"), "");

            string cancelscript = "javascript:window.close();";
            // The delete script is attached on every request, even when the button is hidden just
            // below.
            btnDelete.Attributes.Add("onclick","Delete_Callback();");
            // With isnew=true the delete button is hidden and cancel calls Cancel_Callback. Any
            // other value, or none, makes cancel just close the window.
            if (Request.QueryString["isnew"] != null && Request.QueryString["isnew"] == "true")
            {
                btnDelete.Visible = false;
                btnCancel.Attributes.Add("onclick", "Cancel_Callback();");
            }
            else
            {
                btnCancel.Attributes.Add("onclick", cancelscript);
            }

            // init controls
            if (!Page.IsPostBack)
            {
                // Default Value
                GetDefaultValue();

                // Get datasource
                DataTable addressField = GetAddressField();
                // These lookups read fk_NL_SELECTION_DEFINITION_id, which GetDefaultValue has just
                // copied from segment 6 of the query string. Without a parsable id each returns
                // null and the matching section is skipped.
                DataTable categories = GetCategory();
                DataTable newsletterOutboxes = GetNewsletterOutbox();

                // Adds a type only for sources that have rows. The first item added is selected by
                // default, so the visible type is the first non-empty one in the order address,
                // category, newsletter, unless SetDefaultValue later picks another.
                BindCriteriaType(addressField, categories, newsletterOutboxes);
                
                // Address
                if (addressField != null && addressField.Rows.Count > 0)
                    BindAddressField(addressField);

                // Category
                if (categories != null && categories.Rows.Count > 0)
                {
                    // Category must be bound first because BindCatTopic reads ddlCategory's
                    // current selection, which at this point is its first item.
                    BindCategory(categories);
                    BindCatTopic();
                    BindCategoryField();
                }

                // Newsletter
                if (newsletterOutboxes != null && newsletterOutboxes.Rows.Count > 0)
                {
                    // Binding the outbox list starts the newsletter cascade;
                    // BindNewsletterTemplate continues through newsletters, links and conditions.
                    BindNewsletterOutbox(newsletterOutboxes);
                    BindNewsletterTemplate();
                    // Shows the panel for the currently selected type and binds its conditions. It
                    // is reached only when outboxes exist, and SetDefaultValue calls it again
                    // after selecting the stored type.
                    ChangedCriteriaType();
                    // Must follow the newsletter and link binding because the field list is
                    // filtered by their selections.
                    BindNewsletterField();
                }

                // Set Value 
                SetDefaultValue();

                // Check save button
                if (ddlCriteriaType.Items.Count <= 0)
                    btnSave.Enabled = false;
            }

            // Permission
            CheckPermission();
        }
        #endregion

        #region "Label Translate"
        /// <summary>
        /// Fills every label, group title, validator message and button caption from CULabelling
        /// keys. One key can serve several controls: ConditionLabel and ValueLabel appear in all
        /// three panels, and CategoryLabel labels both the topic dropdown and the category criteria
        /// type item.
        /// </summary>
        private void Labelling()
        {
            // Translate label with labelling engine from iLabel
            this.lblCriteriaType.Text = CULabelling.getString("CriteriaTypeLabel");

            this.divGroupTitleAddressBasicSelection.InnerHtml = CULabelling.getString("AddressBasicSelectionLabel");
            this.divGroupTitleAddressSelectionParameter.InnerHtml = CULabelling.getString("AddressSelectionParameterLabel");
            this.lblAddressField.Text = CULabelling.getString("AddressFieldLabel");
            this.lblAddressCondition.Text = CULabelling.getString("ConditionLabel");
            this.lblAddressValue.Text = CULabelling.getString("ValueLabel");

            this.divGroupTitleCategoryBasicSelection.InnerHtml = CULabelling.getString("CategoryBasicSelectionLabel");
            this.divGroupTitleCategorySelectionParameter.InnerHtml = CULabelling.getString("CategorySelectionParameterLabel");
            this.lblCategory.Text = CULabelling.getString("DimensionLabel");
            this.lblCatTopic.Text = CULabelling.getString("CategoryLabel");
            this.lblCategoryField.Text = CULabelling.getString("SelectionFieldLabel");
            this.lblCategoryCondition.Text = CULabelling.getString("ConditionLabel");
            this.lblCategoryValue.Text = CULabelling.getString("ValueLabel");

            this.divGroupTitleNewsletterBasicSelection.InnerHtml = CULabelling.getString("NewsletterBasicSelectionLabel");
            this.divGroupTitleNewsletterSelectionParameter.InnerHtml = CULabelling.getString("NewsletterSelectionParameterLabel");
            this.lblNewsletterOutbox.Text = CULabelling.getString("NewsletterOutboxLabel");
            this.lblNewsletterTemplate.Text = CULabelling.getString("NewsletterTemplateLabel");
            this.lblNewsletter.Text = CULabelling.getString("NewsletterLabel");
            this.lblLink.Text = CULabelling.getString("LinkLabel");
            this.lblNewsletterField.Text = CULabelling.getString("SelectionFieldLabel");
            this.lblNewsletterCondition.Text = CULabelling.getString("ConditionLabel");
            this.lblNewsletterValue.Text = CULabelling.getString("ValueLabel");

            this.vldRequire.ErrorMessage = CULabelling.getString("RequiredFieldLabel");
            this.vldDate.ErrorMessage = CULabelling.getString("InvalidDateLabel");
            this.vldInt.ErrorMessage = CULabelling.getString("InvalidIntegerLabel");
            this.vldBit.ErrorMessage = CULabelling.getString("InvalidBitLabel");
            this.vldNumber.ErrorMessage = CULabelling.getString("InvalidNumericLabel");
            this.vldBirthDay.ErrorMessage = CULabelling.getString("InvalidBirthDayLabel");

            this.btnSave.Text = CULabelling.getString("SaveButton");
            this.btnDelete.Value = CULabelling.getString("DeleteButton");
            this.btnCancel.Value = CULabelling.getString("CancelButton");
        }
        #endregion

        #region "Default Value"
        /// <summary>
        /// Copies the 22 pipe-separated segments of `values` into the backing fields by position. A
        /// missing or empty parameter, or any other segment count, leaves every field at its
        /// default. Segments 16 and 21 pass through NL_SelectionDefinition.base64Decode, the others
        /// are kept as raw text, and segment 6 goes into ViewState through its property.
        /// </summary>
        private void GetDefaultValue()
        {
            if (Request.QueryString["values"] != null && Request.QueryString["values"] != string.Empty)
            {
                // Split on '|' keeps empty segments, so 'a||b' gives three items. A '|' inside any
                // segment's text adds one to the count and makes the length check reject the whole
                // string.
                string[] queryValue = Request.QueryString["values"].Split("|".ToCharArray());
                if (queryValue.Length == 22)
                {
                    this._ConditionInPanel = queryValue[0];
                    this._ConditionOutPanel = queryValue[1];
                    this._fk_categories_id = queryValue[2];
                    this._fk_categories_topics_id = queryValue[3];
                    this._fk_CUB_sys_ConditionField_id = queryValue[4];
                    this._fk_CUB_sys_ConditionFunction_id = queryValue[5];
                    this.fk_NL_SELECTION_DEFINITION_id = queryValue[6];
                    this._fk_obj_id_Newsletter = queryValue[7];
                    this._fk_obj_id_NewsletterOutbox = queryValue[8];
                    this._fk_obj_id_NewsletterTemplate = queryValue[9];
                    this._Hide = queryValue[10];
                    this._nl_OBJ_SelectionDefinition_id = queryValue[11];
                    this._Panel_Id = queryValue[12];
                    this._Panel_Id_Parent = queryValue[13];
                    this._Position_Id = queryValue[14];
                    this._searchValue_number = queryValue[15];
                    this._searchValue_Text = NL_SelectionDefinition.base64Decode(queryValue[16]);
                    this._searchValue_Date = queryValue[17];
                    this._Selectionfield_type = queryValue[18];
                    this._fk_newsletter_id = queryValue[19];
                    this._fk_obj_link_id = queryValue[20];
                    this._fk_obj_link_name = NL_SelectionDefinition.base64Decode(queryValue[21]);
                }
            }
        }

        /// <summary>
        /// Replays the stored choices into the freshly bound lists. Each parent is selected before
        /// its children are rebound, so the order matters: criteria type first, then category and
        /// topic, then outbox, template, newsletter and link, then fields, conditions and finally
        /// the value. Segment 4 (field id) and segment 5 (condition id) are offered to all three
        /// panels' lists, and SetSelectedValue leaves any list without a matching item unchanged.
        /// </summary>
        private void SetDefaultValue()
        {
            if (Request.QueryString["values"] != null && Request.QueryString["values"] != string.Empty)
            {
                string[] queryValue = Request.QueryString["values"].Split("|".ToCharArray());
                if (queryValue.Length == 22)
                {
                    // Criteria Type
                    SetSelectedValue(ddlCriteriaType, queryValue[18]);
                    // Called after the stored type is selected so the matching panel is visible
                    // and its conditions are bound before the field and value steps below.
                    ChangedCriteriaType();

                    // Category
                    SetSelectedValue(ddlCategory, queryValue[2]);
                    // Rebinding topics after the stored category is selected makes the stored
                    // topic from segment 3 available to select.
                    BindCatTopic();
                    SetSelectedValue(ddlCatTopic, queryValue[3]);

                    // Newsletter
                    SetSelectedValue(ddlNewsletterOutbox, queryValue[8]);
                    // BindNewsletterTemplate already cascades into BindNewsletter and BindLink.
                    // The explicit calls that follow repeat those binds after each stored
                    // selection, so each child list reflects the stored parent instead of the
                    // first item.
                    BindNewsletterTemplate();
                    SetSelectedValue(ddlNewsletterTemplate, queryValue[9]);
                    BindNewsletter();
                    SetSelectedValue(ddlNewsletter, queryValue[19]);
                    BindLink();
                    SetSelectedValue(ddlLink, queryValue[20]);

                    // Field
                    SetSelectedValue(ddlAddressField, queryValue[4]);
                    SetSelectedValue(ddlCategoryField, queryValue[4]);
                    // The newsletter field list depends on whether a newsletter and a link beyond
                    // the first item are selected, so it is bound only after those selections are
                    // restored.
                    BindNewsletterField();
                    SetSelectedValue(ddlNewsletterField, queryValue[4]);

                    // Condition
                    BindAddressCondition();
                    SetSelectedValue(ddlAddressCondition, queryValue[5]);
                    // For a 'day' address field the value control depends on the stored
                    // condition's SQL function, so this must follow selecting that condition.
                    BindAddressValueDay();
                    BindCategoryCondition();
                    SetSelectedValue(ddlCategoryCondition, queryValue[5]);
                    BindNewsletterCondition();
                    SetSelectedValue(ddlNewsletterCondition, queryValue[5]);

                    // Value
                    string searchValue = string.Empty;
                    // Number (segment 15) wins over text (16, base64-decoded) over date (17). A
                    // segment that is empty or holds the literal text 'null' counts as absent. For
                    // example, 'null', '' and 'x' in segments 15, 16 and 17 give 'x', while '5' in
                    // segment 15 gives '5' whatever the others hold.
                    if (queryValue[15].Trim() != "null" && queryValue[15].Trim() != string.Empty)
                        searchValue = queryValue[15].Trim();
                    else if (queryValue[16].Trim() != "null" && queryValue[16].Trim() != string.Empty)
                        searchValue = NL_SelectionDefinition.base64Decode(queryValue[16].Trim());
                    else if (queryValue[17].Trim() != "null" && queryValue[17].Trim() != string.Empty)
                        searchValue = queryValue[17].Trim();

                    // Runs before the value is written because it may rebind the address value
                    // controls, and the dropdown path of that rebinding empties txtAddressValue.
                    // Writing the value afterwards keeps it.
                    ActivateRequireValidate();

                    // The same value goes into the text box and dropdown of every panel. Only the
                    // visible control of the active panel is read back by GetCurrentValue, and
                    // dropdowns match it against the part of each item value before the first '|'.
                    txtAddressValue.Text = searchValue;
                    SetSelectedValue(ddlAddressValue, searchValue);

                    txtCategoryValue.Text = searchValue;
                    SetSelectedValue(ddlCategoryValue, searchValue);

                    txtNewsletterValue.Text = searchValue;
                    SetSelectedValue(ddlNewsletterValue, searchValue);
                }
            }
        }
        #endregion

        #region "Handle Criteria Type"

        /// <summary>
        /// Builds the type list with the fixed values 1 (address), 2 (category) and 3 (newsletter).
        /// ChangedCriteriaType, EnableDateValue and the save code compare these as strings. Items
        /// are appended to whatever the list holds, and this runs only on first load.
        /// </summary>
        private void BindCriteriaType(DataTable addressField, DataTable categories, DataTable newsletterOutboxes)
        {
            ListItem item = null;
            if (addressField != null && addressField.Rows.Count > 0)
            {
                item = new ListItem(CULabelling.getString("AddressLabel"), "1");
                ddlCriteriaType.Items.Add(item);
            }

            if (categories != null && categories.Rows.Count > 0)
            {
                item = new ListItem(CULabelling.getString("CategoryLabel"), "2");
                ddlCriteriaType.Items.Add(item);
            }

            if (newsletterOutboxes != null && newsletterOutboxes.Rows.Count > 0)
            {
                item = new ListItem(CULabelling.getString("NewsletterLabel"), "3");
                ddlCriteriaType.Items.Add(item);
            }
        }
        #endregion

        #region "Handle Address Condition"
        /// <summary>
        /// Returns null when the selection definition id does not parse as an int, and the caller
        /// treats null like an empty table. Otherwise it returns the address fields from
        /// Condition.GetFieldsBySelectionDefination for the current language.
        /// </summary>
        private DataTable GetAddressField()
        {
            // Initialize var
            DataTable dt = null;

            // Convert parameters to numeric
            int selectionDefinitionId = 0;

            if (int.TryParse(fk_NL_SELECTION_DEFINITION_id, out selectionDefinitionId))
            {
                dt = Renmenex.Contact.Condition.GetFieldsBySelectionDefination(selectionDefinitionId, 1, MaskLanguage);
            }

            return dt;
        }

        /// <summary>
        /// Each item value is a pipe-joined composite that later code splits: segment 0 is the
        /// field id, segment 1 is the integer passed to Condition.GetFunctions, segment 2 is the
        /// type keyword, and for dropdown types segment 3 is a table name. For example, '5|2|date|'
        /// selects field 5, loads the conditions for 2 and shows a date box. Nothing is bound
        /// unless the definition id parses.
        /// </summary>
        private void BindAddressField(DataTable table)
        {
            int selectionDefinitionId = 0;

            if (int.TryParse(fk_NL_SELECTION_DEFINITION_id, out selectionDefinitionId))
            {
                ddlAddressField.DataSource = table;
                ddlAddressField.DataValueField = "value";
                ddlAddressField.DataTextField = "name";
                ddlAddressField.DataBind();
            }
        }

        /// <summary>
        /// Loads the condition functions for the selected field's second segment, then rebinds the
        /// value controls so the value input always follows the field. That segment must parse as
        /// an int or int.Parse throws. Nothing happens when the field list is empty, hidden or has
        /// no selection.
        /// </summary>
        private void BindAddressCondition()
        {
            if (ddlAddressField.Items.Count > 0 && ddlAddressField.Visible && ddlAddressField.SelectedIndex >= 0)
            {
                string[] nameValue = ddlAddressField.SelectedValue.Split("|".ToCharArray());
                ddlAddressCondition.DataSource = Renmenex.Contact.Condition.GetFunctions(int.Parse(nameValue[1]), MaskLanguage);
                ddlAddressCondition.DataTextField = "FunctionName";
                ddlAddressCondition.DataValueField = "_CUB_sys_ConditionFunction_id";
                ddlAddressCondition.DataBind();
                BindAddressValue();
            }
        }

        /// <summary>
        /// Chooses the value input from the selected field's type keyword. Dropdown types get a
        /// list loaded from the named table and no required check, the typed kinds get the text box
        /// with their format validator, and 'day' is left to BindAddressValueDay. All validators
        /// are switched off and the required one is aimed at txtAddressValue first, so a keyword
        /// matching no case keeps only the required check on whichever control was already visible.
        /// </summary>
        private void BindAddressValue()
        {
            //initialize var
            if (ddlAddressField.Items.Count > 0 && ddlAddressField.Visible && ddlAddressField.SelectedIndex >= 0)
            {
                // The label may have been hidden by ActivateRequireValidate for a condition that
                // needs no value; rebinding the value shows it again.
                if (!this.lblAddressValue.Visible)
                    this.lblAddressValue.Visible = true;

                string[] nameValue = ddlAddressField.SelectedValue.Split("|".ToCharArray());

                // Reset validator
                vldRequire.Enabled = true;
                vldRequire.ControlToValidate = "txtAddressValue";
                vldDate.Enabled = false;
                vldInt.Enabled = false;
                vldBit.Enabled = false;
                vldNumber.Enabled = false;
                vldBirthDay.Enabled = false;

                // load GroupName column
                switch (nameValue[2].ToLower())
                {
                    case "dropdown":
                        BindAddressValueDropDown(nameValue[3]);
                        vldRequire.Enabled = false;
                        break;
                    case "date":
                        txtAddressValue.Visible = true;
                        ddlAddressValue.Visible = false;
                        EnableDateValue(true);
                        vldDate.Enabled = true;
                        vldDate.ControlToValidate = "txtAddressValue";
                        break;
                    case "text":
                        txtAddressValue.Visible = true;
                        ddlAddressValue.Visible = false;
                        EnableDateValue(false);
                        break;
                    case "number":
                        txtAddressValue.Visible = true;
                        ddlAddressValue.Visible = false;
                        EnableDateValue(false);
                        vldNumber.Enabled = true;
                        vldNumber.ControlToValidate = "txtAddressValue";
                        break;
                    case "day":
                        BindAddressValueDay();
                        break;
                    case "int":
                        txtAddressValue.Visible = true;
                        ddlAddressValue.Visible = false;
                        EnableDateValue(false);
                        vldInt.Enabled = true;
                        vldInt.ControlToValidate = "txtAddressValue";
                        break;
                    case "bit":
                        txtAddressValue.Visible = true;
                        ddlAddressValue.Visible = false;
                        EnableDateValue(false);
                        vldBit.Enabled = true;
                        vldBit.ControlToValidate = "txtAddressValue";
                        break;
                }
            }
        }

        /// <summary>
        /// Switches the address panel to its dropdown, empties the hidden text box, and fills the
        /// list with the id and name columns that Condition.GetData returns for the given table.
        /// </summary>
        private void BindAddressValueDropDown(string tableName)
        {
            txtAddressValue.Visible = false;
            txtAddressValue.Text = string.Empty;
            ddlAddressValue.Visible = true;
            ddlAddressValue.DataSource = Renmenex.Contact.Condition.GetData(tableName, MaskLanguage);
            ddlAddressValue.DataTextField = "name";
            ddlAddressValue.DataValueField = "id";
            ddlAddressValue.DataBind();
        }
        
        /// <summary>
        /// Acts only for 'day' fields with a selected condition, and picks the input from that
        /// condition's SQL function text. Without 'Day_' the text gives a date box with date
        /// validation. With 'Day_', 'Month' gives a 1–12 list, 'Week' a 1–53 list, and anything
        /// else an integer box. Matching ignores case, and Month is tested before Week, so a
        /// function naming both gets the month list.
        /// </summary>
        private void BindAddressValueDay()
        {
            // Returns early on an empty field list because SelectedValue would then be empty, its
            // split would have a single segment, and reading segment 2 would throw.
            if (ddlAddressField.Items.Count <= 0) return;
            string[] nameValue = ddlAddressField.SelectedValue.Split("|".ToCharArray());
            // SetDefaultValue and the condition change handler call this without checking the
            // field type, so this guard keeps non-day fields untouched.
            if(nameValue[2].ToLower() != "day") return;

            if (ddlAddressCondition.Items.Count > 0 && ddlAddressCondition.Visible && ddlAddressCondition.SelectedIndex >= 0)
            {
                // Initialize var
                txtAddressValue.Text = string.Empty;
                // Reset validator
                vldRequire.Enabled = true;
                vldRequire.ControlToValidate = "txtAddressValue";
                vldDate.Enabled = false;
                vldInt.Enabled = false;
                vldBit.Enabled = false;
                vldNumber.Enabled = false;
                vldBirthDay.Enabled = false;

                // Get sql function of selected condition
                string strSQL = GetFunctionById(int.Parse(ddlAddressCondition.SelectedValue));
                
                // Check if the function need input value day
                if (strSQL.IndexOf("Day_", StringComparison.OrdinalIgnoreCase) < 0)
                {
                    txtAddressValue.Visible = true;
                    ddlAddressValue.Visible = false;
                    EnableDateValue(true);
                    vldDate.Enabled = true;
                    vldDate.ControlToValidate = "txtAddressValue";
                }
                else
                {
                    EnableDateValue(false);

                    // Change DropDownList to one of 1-12 if the strSQL contains 'Month'
                    if (strSQL.IndexOf("Month", StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        txtAddressValue.Visible = false;
                        ddlAddressValue.Visible = true;
                        vldRequire.Enabled = false;
                        // The list is cleared before the numbers are added so repeated calls do
                        // not append a second run of items.
                        ddlAddressValue.Items.Clear();
                        ListItem item = null;
                        for (int i = 1; i <= 12; i++)
                        {
                            item = new ListItem(i.ToString(), i.ToString());
                            ddlAddressValue.Items.Add(item);
                        }
                    }
                    else if (strSQL.IndexOf("Week", StringComparison.OrdinalIgnoreCase) >= 0)
                    {
                        txtAddressValue.Visible = false;
                        ddlAddressValue.Visible = true;
                        vldRequire.Enabled = false;
                        ddlAddressValue.Items.Clear();
                        ListItem item = null;
                        for (int i = 1; i <= 53; i++)
                        {
                            item = new ListItem(i.ToString(), i.ToString());
                            ddlAddressValue.Items.Add(item);
                        }
                    }
                    else
                    {
                        txtAddressValue.Visible = true;
                        ddlAddressValue.Visible = false;
                        // vldInt is enabled without changing its ControlToValidate, so it checks
                        // whichever text box it was last pointed at.
                        vldInt.Enabled = true;
                    }
                }
            }
        }
        #endregion

        #region "Handle Category Condition"
        /// <summary>
        /// Same pattern as GetAddressField: null unless the selection definition id parses,
        /// otherwise Condition.GetCategories for the current language and that id.
        /// </summary>
        private DataTable GetCategory()
        {
            // Initialize var
            DataTable dt = null;

            // Convert parameters to numeric
            int selectionDefinitionId = 0;

            if (int.TryParse(fk_NL_SELECTION_DEFINITION_id, out selectionDefinitionId))
            {
                dt = Renmenex.Contact.Condition.GetCategories(MaskLanguage, selectionDefinitionId);
            }

            return dt;
        }

        /// <summary>
        /// Items use categories_id as the value, which SetDefaultValue matches against segment 2
        /// and SetParentWindow returns as fk_categories_id.
        /// </summary>
        private void BindCategory(DataTable table)
        {
            ddlCategory.DataSource = table;
            ddlCategory.DataValueField = "categories_id";
            ddlCategory.DataTextField = "categories";
            ddlCategory.DataBind();
        }

        /// <summary>
        /// Rebinds topics only when the selected category parses as an int and the definition id is
        /// positive. In any other case the topic list keeps its previous items instead of being
        /// cleared.
        /// </summary>
        private void BindCatTopic()
        {
            // Initialize var
            int catId = 0;
            int selectionDefinitionId = 0;

            int.TryParse(fk_NL_SELECTION_DEFINITION_id, out selectionDefinitionId);

            if (int.TryParse(ddlCategory.SelectedValue, out catId) && selectionDefinitionId > 0)
            {
                ddlCatTopic.DataSource = Renmenex.Contact.Condition.GetCatTopics(catId, MaskLanguage, selectionDefinitionId);
                ddlCatTopic.DataValueField = "categories_topics_id";
                ddlCatTopic.DataTextField = "topics";
                ddlCatTopic.DataBind();
            }
        }

        /// <summary>
        /// Category fields come from Condition.GetCategoriesField for the language alone, whatever
        /// category or topic is chosen. They use the same pipe-joined values as the address fields.
        /// </summary>
        private void BindCategoryField()
        {
            ddlCategoryField.DataSource = Renmenex.Contact.Condition.GetCategoriesField(MaskLanguage);
            ddlCategoryField.DataValueField = "value";
            ddlCategoryField.DataTextField = "name";
            ddlCategoryField.DataBind();
        }

        /// <summary>
        /// An empty table name produces two fixed items, value 0 labelled UnsubscribeLabel and
        /// value 1 labelled SubscribeButton. Otherwise the list is loaded from Condition.GetData.
        /// </summary>
        private void BindCategoryValueDropDown(string tableName)
        {
            txtCategoryValue.Visible = false;
            txtCategoryValue.Text = string.Empty;
            ddlCategoryValue.Visible = true;

            if (tableName != string.Empty)
            {
                ddlCategoryValue.DataSource = Renmenex.Contact.Condition.GetData(tableName, MaskLanguage);
                ddlCategoryValue.DataTextField = "name";
                ddlCategoryValue.DataValueField = "id";
                ddlCategoryValue.DataBind();
            }
            else
            {
                ddlCategoryValue.Items.Clear();
                ListItem item = null;
                item = new ListItem(CULabelling.getString("UnsubscribeLabel"), "0");
                ddlCategoryValue.Items.Add(item);
                item = new ListItem(CULabelling.getString("SubscribeButton"), "1");
                ddlCategoryValue.Items.Add(item);
            }
        }

        /// <summary>
        /// There is no item-count test here. An empty list reports SelectedIndex -1, so the guard
        /// still skips the lookup. After binding the conditions it rebinds the category value
        /// controls.
        /// </summary>
        private void BindCategoryCondition()
        {
            if (ddlCategoryField.Visible && ddlCategoryField.SelectedIndex >= 0)
            {
                string[] nameValue = ddlCategoryField.SelectedValue.Split("|".ToCharArray());

                // load GroupId from GroupName column
                ddlCategoryCondition.DataSource = Renmenex.Contact.Condition.GetFunctions(int.Parse(nameValue[1]), MaskLanguage);
                ddlCategoryCondition.DataTextField = "FunctionName";
                ddlCategoryCondition.DataValueField = "_CUB_sys_ConditionFunction_id";
                ddlCategoryCondition.DataBind();
                BindCategoryValue();
            }
        }

        /// <summary>
        /// Mirrors BindAddressValue for the category panel and aims the shared validators at
        /// txtCategoryValue. Here 'birthday' shares the integer branch, and there is no 'day' case.
        /// </summary>
        private void BindCategoryValue()
        {
            //initialize var
            if (ddlCategoryField.Visible && ddlCategoryField.SelectedIndex >= 0)
            {
                if (!this.lblCategoryValue.Visible)
                    this.lblCategoryValue.Visible = true;

                string[] nameValue = ddlCategoryField.SelectedValue.Split("|".ToCharArray());

                // Reset validator
                vldRequire.Enabled = true;
                vldRequire.ControlToValidate = "txtCategoryValue";
                vldDate.Enabled = false;
                vldInt.Enabled = false;
                vldBit.Enabled = false;
                vldNumber.Enabled = false;
                vldBirthDay.Enabled = false;

                // load GroupName column
                switch (nameValue[2].ToLower())
                {
                    case "dropdown":
                        txtCategoryValue.Visible = false;
                        ddlCategoryValue.Visible = true;		
                        EnableDateValue(false);
                        BindCategoryValueDropDown(nameValue[3]);
                        vldRequire.Enabled = false;
                        break;
                    case "date":
                        txtCategoryValue.Visible = true;
                        ddlCategoryValue.Visible = false;
                        EnableDateValue(true);
                        vldDate.ControlToValidate = "txtCategoryValue";
                        vldDate.Enabled = true;
                        break;
                    case "text":
                        txtCategoryValue.Visible = true;
                        ddlCategoryValue.Visible = false;
                        EnableDateValue(false);
                        break;
                    case "number":
                        txtCategoryValue.Visible = true;
                        ddlCategoryValue.Visible = false;
                        EnableDateValue(false);
                        vldNumber.Enabled = true;
                        vldNumber.ControlToValidate = "txtCategoryValue";
                        break;
                    case "birthday":
                    case "int":		
                        txtCategoryValue.Visible = true;
                        ddlCategoryValue.Visible = false;
                        EnableDateValue(false);
                        vldInt.Enabled = true;
                        vldInt.ControlToValidate = "txtCategoryValue";
                        break;
                    case "bit":
                        txtCategoryValue.Visible = true;
                        ddlCategoryValue.Visible = false;
                        EnableDateValue(false);
                        vldBit.Enabled = true;
                        vldBit.ControlToValidate = "txtCategoryValue";
                        break;
                }
            }
        }
        #endregion

        #region "Handle Newsletter Condition"
        /// <summary>
        /// Passes both the UI language and UtilCommon.GetDefaultLanguage() to the lookup.
        /// ChangedCriteriaType also calls it on postbacks, when the id comes back from ViewState.
        /// </summary>
        private DataTable GetNewsletterOutbox()
        {
            // Initialize var
            DataTable dt = null;
            int selectionDefinitionId = 0;

            if (int.TryParse(fk_NL_SELECTION_DEFINITION_id, out selectionDefinitionId))
            {
                dt = Renmenex.Contact.Condition.GetNewsletterOutbox(MaskLanguage, UtilCommon.GetDefaultLanguage(), selectionDefinitionId);
            }

            return dt;
        }

        /// <summary>
        /// Items use id as the value, which SetDefaultValue matches against segment 8 and
        /// SetParentWindow returns as fk_obj_id_NewsletterOutbox.
        /// </summary>
        private void BindNewsletterOutbox(DataTable table)
        {
            ddlNewsletterOutbox.DataSource = table;
            ddlNewsletterOutbox.DataValueField = "id";
            ddlNewsletterOutbox.DataTextField = "name";
            ddlNewsletterOutbox.DataBind();
        }
        
        /// <summary>
        /// Starts the newsletter cascade: templates for the selected outbox, then BindNewsletter,
        /// BindLink and BindNewsletterCondition in turn. Templates are rebound only when an outbox
        /// with an integer id is selected and the definition id is positive. The downstream calls
        /// always run, against whatever the lists now hold.
        /// </summary>
        private void BindNewsletterTemplate()
        {   
            // Initialize var
            int outboxId = 0;
            int selectionDefinitionId = 0;

            int.TryParse(fk_NL_SELECTION_DEFINITION_id, out selectionDefinitionId);

            if (ddlNewsletterOutbox.SelectedIndex >= 0 && int.TryParse(ddlNewsletterOutbox.SelectedValue, out outboxId) && selectionDefinitionId > 0)
            {
                ddlNewsletterTemplate.DataSource = Renmenex.Contact.Condition.GetNewsletterTemplate(outboxId, MaskLanguage, UtilCommon.GetDefaultLanguage(), selectionDefinitionId);
                ddlNewsletterTemplate.DataValueField = "id";
                ddlNewsletterTemplate.DataTextField = "name";
                ddlNewsletterTemplate.DataBind();
            }

            BindNewsletter();
        }

        /// <summary>
        /// Rebinds newsletters only for a selected template with an integer id, and always
        /// continues to BindLink.
        /// </summary>
        private void BindNewsletter()
        {
            // Initialize var
            int templateId = 0;

            if (ddlNewsletterTemplate.SelectedIndex >= 0 && int.TryParse(ddlNewsletterTemplate.SelectedValue, out templateId))
            {
                ddlNewsletter.DataSource = Renmenex.Contact.Condition.GetNewsletter(templateId, MaskLanguage);
                ddlNewsletter.DataValueField = "id";
                ddlNewsletter.DataTextField = "name";
                ddlNewsletter.DataBind();
            }
            BindLink();
        }

        /// <summary>
        /// Link names go through Utility.TableReplaceUmlaut on the name column before binding, and
        /// the selected item's text is what the save step reports as fk_obj_link_name. It always
        /// ends by rebinding the newsletter conditions.
        /// </summary>
        private void BindLink()
        {
            int newsletterId = 0;
            if (ddlNewsletter.SelectedIndex >= 0 && int.TryParse(ddlNewsletter.SelectedValue, out newsletterId))
            {
                DataTable dt = Renmenex.Contact.Condition.GetLink(newsletterId, MaskLanguage);
                ddlLink.DataSource = Renmenex.ContentUpdate.Utility.TableReplaceUmlaut(dt, "name", true);
                ddlLink.DataValueField = "id";
                ddlLink.DataTextField = "name";
                ddlLink.DataBind();
            }
            BindNewsletterCondition();
        }

        /// <summary>
        /// Builds the field list from Condition.GetNewsletterField and trims it by the newsletter
        /// and link selections. With a newsletter beyond the first item selected, rows whose
        /// TypeName ends in 'Int' are dropped, and if a link beyond the first is also selected,
        /// four more rows go. Nothing is bound while the newsletter list is empty.
        /// </summary>
        private void BindNewsletterField()
        {   
            if (ddlNewsletter.Items.Count <= 0)
                return;

            DataTable newsletterField = Renmenex.Contact.Condition.GetNewsletterField(MaskLanguage);

            // The test is > 0, not >= 0, so choosing the first newsletter keeps the full field
            // list.
            if (ddlNewsletter.SelectedIndex > 0)
            {
                // LIKE '%Int' matches TypeName values ending in 'Int'. Select returns an array, so
                // the rows can be removed from the table while looping over it.
                DataRow[] foundRows = newsletterField.Select("TypeName LIKE '%Int'");
                foreach (DataRow dr in foundRows)
                {
                    newsletterField.Rows.Remove(dr);
                }

                if(ddlLink.SelectedIndex > 0)
                {
                    // The four rows are taken by reference before any removal, so the rows at
                    // positions 0, 1, 2 and 5 of the already filtered table are the ones removed,
                    // even though each removal shifts the later positions. The filtered table
                    // needs at least six rows or Rows[5] throws.
                    DataRow dr1 = newsletterField.Rows[0];
                    DataRow dr2 = newsletterField.Rows[1];
                    DataRow dr3 = newsletterField.Rows[2];
                    DataRow dr4 = newsletterField.Rows[5];
                    newsletterField.Rows.Remove(dr1);
                    newsletterField.Rows.Remove(dr2);
                    newsletterField.Rows.Remove(dr3);
                    newsletterField.Rows.Remove(dr4);
                }
            }
            
            ddlNewsletterField.DataSource = newsletterField;
            ddlNewsletterField.DataValueField = "value";
            ddlNewsletterField.DataTextField = "name";
            ddlNewsletterField.DataBind();

            BindNewsletterCondition();
        }

        /// <summary>
        /// Same shape as the other condition binders, applied to the newsletter panel. It ends by
        /// rebinding the newsletter value controls.
        /// </summary>
        private void BindNewsletterCondition()
        {
            if (ddlNewsletterField.Items.Count > 0 && ddlNewsletterField.Visible && ddlNewsletterField.SelectedIndex >= 0)
            {
                string[] nameValue = ddlNewsletterField.SelectedValue.Split("|".ToCharArray());

                // load GroupId from GroupName column
                ddlNewsletterCondition.DataSource = Renmenex.Contact.Condition.GetFunctions(int.Parse(nameValue[1]), MaskLanguage);
                ddlNewsletterCondition.DataTextField = "FunctionName";
                ddlNewsletterCondition.DataValueField = "_CUB_sys_ConditionFunction_id";
                ddlNewsletterCondition.DataBind();
                BindNewsletterValue();
            }
        }
        
        /// <summary>
        /// An empty table name gives a single fixed item, value 1 labelled ClickedLabel. Otherwise
        /// the list is loaded from Condition.GetData.
        /// </summary>
        private void BindNewsletterValueDropDown(string tableName)
        {
            txtNewsletterValue.Visible = false;
            txtNewsletterValue.Text = string.Empty;
            ddlNewsletterValue.Visible = true;

            if (tableName != string.Empty)
            {
                ddlNewsletterValue.DataSource = Renmenex.Contact.Condition.GetData(tableName, MaskLanguage);
                ddlNewsletterValue.DataTextField = "name";
                ddlNewsletterValue.DataValueField = "id";
                ddlNewsletterValue.DataBind();
            }
            else
            {
                ddlNewsletterValue.Items.Clear();
                ListItem item = null;
                item = new ListItem(CULabelling.getString("ClickedLabel"), "1");
                ddlNewsletterValue.Items.Add(item);
            }
        }

        /// <summary>
        /// Mirrors BindCategoryValue for the newsletter panel, pointing the shared validators at
        /// txtNewsletterValue; 'birthday' again shares the integer branch.
        /// </summary>
        private void BindNewsletterValue()
        {
            //initialize var
            if (ddlNewsletterField.Visible && ddlNewsletterField.SelectedIndex >= 0)
            {
                if (!this.lblNewsletterValue.Visible)
                    this.lblNewsletterValue.Visible = true;

                string[] nameValue = ddlNewsletterField.SelectedValue.Split("|".ToCharArray());

                // Reset validator
                vldRequire.Enabled = true;
                vldRequire.ControlToValidate = "txtNewsletterValue";
                vldDate.Enabled = false;
                vldInt.Enabled = false;
                vldBit.Enabled = false;
                vldNumber.Enabled = false;
                vldBirthDay.Enabled = false;

                // load GroupName column
                switch (nameValue[2].ToLower())
                {
                    case "dropdown":
                        txtNewsletterValue.Visible = false;
                        ddlNewsletterValue.Visible = true;
                        EnableDateValue(false);
                        BindNewsletterValueDropDown(nameValue[3]);
                        vldRequire.Enabled = false;
                        break;
                    case "date":
                        txtNewsletterValue.Visible = true;
                        ddlNewsletterValue.Visible = false;
                        EnableDateValue(true);
                        vldDate.ControlToValidate = "txtNewsletterValue";
                        vldDate.Enabled = true;
                        break;
                    case "text":
                        txtNewsletterValue.Visible = true;
                        ddlNewsletterValue.Visible = false;
                        EnableDateValue(false);
                        break;
                    case "number":
                        txtNewsletterValue.Visible = true;
                        ddlNewsletterValue.Visible = false;
                        EnableDateValue(false);
                        vldNumber.Enabled = true;
                        vldNumber.ControlToValidate = "txtNewsletterValue";
                        break;
                    case "birthday":
                    case "int":
                        txtNewsletterValue.Visible = true;
                        ddlNewsletterValue.Visible = false;
                        EnableDateValue(false);
                        vldInt.Enabled = true;
                        vldInt.ControlToValidate = "txtNewsletterValue";
                        break;
                    case "bit":
                        txtNewsletterValue.Visible = true;
                        ddlNewsletterValue.Visible = false;
                        EnableDateValue(false);
                        vldBit.Enabled = true;
                        vldBit.ControlToValidate = "txtNewsletterValue";
                        break;
                }
            }
        }
        #endregion

        #region "Changed Event"
        /// <summary>
        /// The change handlers re-run part of the cascade on postbacks. At that point the backing
        /// fields are empty and only the ViewState id is available.
        /// </summary>
        protected void ddlCriteriaType_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ChangedCriteriaType();
        }

        /// <summary>
        /// Refreshes the day-specific input for the new condition, then applies the hide rule for
        /// conditions that need no value.
        /// </summary>
        protected void ddlAddressCondition_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            BindAddressValueDay ();
            ActivateRequireValidate();
        }

        /// <summary>
        /// Empties the entered value before rebinding conditions, which in turn rebinds the value
        /// controls for the new field type.
        /// </summary>
        protected void ddlAddressField_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            txtAddressValue.Text = string.Empty;
            BindAddressCondition();
        }

        protected void ddlCategory_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            BindCatTopic();
        }

        /// <summary>
        /// Nothing here depends on the topic selection until save, when SetParentWindow reads it.
        /// </summary>
        protected void ddlCatTopic_SelectedIndexChanged(object sender, System.EventArgs e)
        { 
        }

        protected void ddlCategoryField_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            txtCategoryValue.Text = string.Empty;
            BindCategoryCondition();
        }

        /// <summary>
        /// In the category and newsletter panels a condition change only applies the hide rule;
        /// their value controls are not rebound.
        /// </summary>
        protected void ddlCategoryCondition_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ActivateRequireValidate();
        }

        /// <summary>
        /// A new outbox reloads templates, which cascades through newsletters, links and
        /// conditions. The field list is not refiltered here.
        /// </summary>
        protected void ddlNewsletterOutbox_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            BindNewsletterTemplate();
        }

        /// <summary>
        /// BindNewsletter already cascades to links and conditions. BindNewsletterField then
        /// refilters the field list for the new selection and rebinds conditions again.
        /// </summary>
        protected void ddlNewsletterTemplate_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            BindNewsletter();
            BindNewsletterField();
        }

        /// <summary>
        /// Rebinds links for the new newsletter, then refilters fields because the removed rows
        /// depend on whether a newsletter beyond the first is selected.
        /// </summary>
        protected void ddlNewsletter_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            BindLink();
            BindNewsletterField();
        }

        /// <summary>
        /// A link change alters which field rows BindNewsletterField removes, so the field list and
        /// its conditions are rebuilt.
        /// </summary>
        protected void ddlLink_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            BindNewsletterField();
        }

        protected void ddlNewsletterField_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            txtNewsletterValue.Text = string.Empty;
            BindNewsletterCondition();
        }

        protected void ddlNewsletterCondition_SelectedIndexChanged(object sender, System.EventArgs e)
        {
            ActivateRequireValidate();
        }
        #endregion

        #region "Support"
        /// <summary>
        /// Shows one panel for the selected type value and rebinds its lists, after emptying all
        /// three entered values. Type 1 only rebinds the address conditions and points the date and
        /// required validators at the address box. Type 2 rebinds the category fields and
        /// conditions, and type 3 fetches outboxes again and rebuilds the whole newsletter chain.
        /// </summary>
        private void ChangedCriteriaType()
        {   
            // Returns without touching the panels when the type list is empty, which happens when
            // all three sources were empty on first load.
            if (ddlCriteriaType == null || !(ddlCriteriaType.Items.Count > 0))  return;
            
            txtAddressValue.Text = string.Empty;
            txtCategoryValue.Text = string.Empty;
            txtNewsletterValue.Text = string.Empty;

            // See this item in ddlCriteriaType
            if (ddlCriteriaType.SelectedValue == "1")
            {
                pnlAddress.Visible = true;
                pnlCategory.Visible = false;
                pnlNewsletter.Visible = false;

                BindAddressCondition();
                vldDate.ControlToValidate = "txtAddressValue";
                vldRequire.ControlToValidate = "txtAddressValue";
            }
            else if (ddlCriteriaType.SelectedValue == "2")
            {
                pnlAddress.Visible = false;
                pnlCategory.Visible = true;
                pnlNewsletter.Visible = false;

                BindCategoryField();
                BindCategoryCondition();
            }
            else if (ddlCriteriaType.SelectedValue == "3")
            {
                pnlAddress.Visible = false;
                pnlCategory.Visible = false;
                pnlNewsletter.Visible = true;

                // Outboxes are fetched again because the first-load table is not kept across
                // requests; on a postback the id comes from ViewState.
                DataTable dt = GetNewsletterOutbox();
                BindNewsletterOutbox(dt);
                BindNewsletterTemplate();
                BindNewsletterField();
                BindNewsletterCondition();
            }
        }

        /// <summary>
        /// Adds or removes the TxtDatePicker CSS class on the text box of the panel chosen by
        /// ddlCriteriaType, not the caller's panel. Adding checks for the class ignoring case, so
        /// repeated calls do not duplicate it. Removal replaces every case-sensitive occurrence and
        /// trims, so 'input TxtDatePicker' becomes 'input'.
        /// </summary>
        private void EnableDateValue(bool value)
        {
            if (value)
            {
                if (ddlCriteriaType.SelectedValue == "1")
                {
                    if ( txtAddressValue.CssClass.IndexOf("TxtDatePicker", StringComparison.OrdinalIgnoreCase) < 0)
                    {
                        txtAddressValue.CssClass += " TxtDatePicker";
                    }
                }
                else if (ddlCriteriaType.SelectedValue == "2")
                {
                    if ( txtCategoryValue.CssClass.IndexOf("TxtDatePicker", StringComparison.OrdinalIgnoreCase) < 0)
                    {
                        txtCategoryValue.CssClass += " TxtDatePicker";
                    }
                }
                else if (ddlCriteriaType.SelectedValue == "3")
                {
                    if ( txtNewsletterValue.CssClass.IndexOf("TxtDatePicker", StringComparison.OrdinalIgnoreCase) < 0)
                    {
                        txtNewsletterValue.CssClass += " TxtDatePicker";
                    }
                }
            }
            else
            {
                if (ddlCriteriaType.SelectedValue == "1")
                {
                    txtAddressValue.CssClass = txtAddressValue.CssClass.Replace("TxtDatePicker", string.Empty).Trim();
                }
                else if (ddlCriteriaType.SelectedValue == "2")
                {
                    txtCategoryValue.CssClass = txtCategoryValue.CssClass.Replace("TxtDatePicker", string.Empty).Trim();
                }
                else if (ddlCriteriaType.SelectedValue == "3")
                {
                    txtNewsletterValue.CssClass = txtNewsletterValue.CssClass.Replace("TxtDatePicker", string.Empty).Trim();
                }
            }
        }

        /// <summary>
        /// Selects the first item whose value, trimmed and cut at the first '|', equals the given
        /// text ignoring case; the given text itself is not trimmed. For example, '5' matches an
        /// item '5|2|date|'. An empty list, or no match, leaves the current selection as it was.
        /// </summary>
        private void SetSelectedValue(DropDownList dropdown, string value)
        {
            if (dropdown == null || !(dropdown.Items.Count > 0)) return;

            foreach (ListItem item in dropdown.Items)
            {
                string[] values = item.Value.Trim().Split("|".ToCharArray());
                if (values.Length != 0)
                {
                    if (values[0].Trim().Equals(value, StringComparison.OrdinalIgnoreCase))
                    {
                        // The selection is cleared first because a DropDownList throws when more
                        // than one item is marked selected.
                        dropdown.SelectedIndex = -1;
                        item.Selected = true;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Runs only when the validators pass and `values` still splits into 22 segments. An
        /// invalid page empties JavascriptCode, and a bad query leaves it as it was. The script
        /// assigns one property per segment onto a client-side `values` object: the active panel's
        /// lists supply their ids, and every other segment is echoed back.
        /// </summary>
        private void SetParentWindow()
        {
            // Check input validation
             if (Page.IsValid)
             {
                // Parameters convert to script
                if (Request.QueryString["values"] != null && Request.QueryString["values"] != string.Empty)
                {
                    string[] queryValue = Request.QueryString["values"].Split("|".ToCharArray());
                    if (queryValue.Length == 22)
                    {
                        StringBuilder sb = new StringBuilder();

                        // Each value is either escaped with JavaScriptStringEncode inside quotes
                        // or passed through JsLiteral where a bare number or null is wanted.
                        sb.AppendLine(string.Format("values.ConditionInPanel= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[0])));
                        sb.AppendLine(string.Format("values.ConditionOutPanel= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[1])));
                        
                        string fk_categories_id = queryValue[2];
                        string fk_categories_topics_id = queryValue[3];

                        // Category ids come from the lists only while the category type is active;
                        // for other types the stored segments 2 and 3 are returned unchanged.
                        if (ddlCriteriaType.SelectedValue == "2")
                        {
                            if(ddlCategory.SelectedIndex >= 0)
                                fk_categories_id = ddlCategory.SelectedValue;
                            if(ddlCatTopic.SelectedIndex >= 0)
                                fk_categories_topics_id = ddlCatTopic.SelectedValue;
                        }
                        sb.AppendLine(string.Format("values.fk_categories_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(fk_categories_id)));
                        sb.AppendLine(string.Format("values.fk_categories_topics_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(fk_categories_topics_id)));
                        // Field and condition ids come from whichever panel is active, through
                        // GetConditionField and GetConditionFunction.
                        sb.AppendLine(string.Format("values.fk_CUB_sys_ConditionField_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(GetConditionField())));
                        sb.AppendLine(string.Format("values.fk_CUB_sys_ConditionFunction_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(GetConditionFunction())));
                        sb.AppendLine(string.Format("values.fk_NL_SELECTION_DEFINITION_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[6])));

                        string fk_newsletter_id = queryValue[19];
                        string fk_obj_id_NewsletterOutbox = queryValue[8];
                        string fk_obj_id_NewsletterTemplate = queryValue[9];
                        string fk_obj_link_id = queryValue[20];
                        // Unlike GetDefaultValue, this reads segment 21 without base64Decode. With
                        // the newsletter type active and a link selected, it is replaced by that
                        // link's display text.
                        string fk_obj_link_name = queryValue[21];

                        if (ddlCriteriaType.SelectedValue == "3")
                        {
                            if (ddlNewsletter.SelectedIndex >= 0)
                                fk_newsletter_id = ddlNewsletter.SelectedValue;
                            if (ddlNewsletterOutbox.SelectedIndex >= 0)
                                fk_obj_id_NewsletterOutbox = ddlNewsletterOutbox.SelectedValue;
                            if (ddlNewsletterTemplate.SelectedIndex >= 0)
                                fk_obj_id_NewsletterTemplate = ddlNewsletterTemplate.SelectedValue;
                            if (ddlLink.SelectedIndex >= 0)
                            {
                                fk_obj_link_id = ddlLink.SelectedValue;
                                // SelectedItem is present here because SelectedIndex >= 0 was
                                // checked.
                                fk_obj_link_name = ddlLink.SelectedItem.Text;
                            }
                        }
                        // The newsletter object id is always echoed from segment 7. Outbox,
                        // template and Panel_Id_Parent go through JsLiteral, so numeric ids and
                        // 'null' are written unquoted.
                        sb.AppendLine(string.Format("values.fk_obj_id_Newsletter= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[7])));
                        sb.AppendLine(string.Format("values.fk_obj_id_NewsletterOutbox= {0}; ", JsLiteral(fk_obj_id_NewsletterOutbox)));
                        sb.AppendLine(string.Format("values.fk_obj_id_NewsletterTemplate= {0}; ", JsLiteral(fk_obj_id_NewsletterTemplate)));
                        sb.AppendLine(string.Format("values.Hide= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[10])));
                        sb.AppendLine(string.Format("values.nl_OBJ_SelectionDefinition_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[11])));

                        sb.AppendLine(string.Format("values.Panel_Id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[12])));
                        sb.AppendLine(string.Format("values.Panel_Id_Parent= {0}; ", JsLiteral(queryValue[13])));
                        sb.AppendLine(string.Format("values.Position_Id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(queryValue[14])));

                        // Get search value
                        string[] searchValue = GetCurrentValue();

                        // GetCurrentValue returns [number, text, date]. The number slot may hold
                        // 'null', which JsLiteral writes as a bare null, while the text and date
                        // slots are always quoted.
                        sb.AppendLine(string.Format("values.searchValue_number= {0}; ", JsLiteral(searchValue[0])));
                        sb.AppendLine(string.Format("values.searchValue_Text= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(searchValue[1])));
                        sb.AppendLine(string.Format("values.searchValue_Date= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(searchValue[2])));

                        // The active type value 1, 2 or 3, which SetDefaultValue later reads back
                        // from segment 18 to select the type.
                        sb.AppendLine(string.Format("values.Selectionfield_type= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(ddlCriteriaType.SelectedValue)));

                        sb.AppendLine(string.Format("values.fk_newsletter_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(fk_newsletter_id)));
                        sb.AppendLine(string.Format("values.fk_obj_link_id= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(fk_obj_link_id)));
                        sb.AppendLine(string.Format("values.fk_obj_link_name= \"{0}\"; ", HttpUtility.JavaScriptStringEncode(fk_obj_link_name)));

                        // The emitted script gets the opener through util.getWin and passes the
                        // `sid` query value plus the Base64-encoded JSON of `values` to
                        // def.setSelectionValue. It then closes the pop-up.
                        sb.AppendLine("var mainwin = util.getWin();");
                        sb.AppendLine("mainwin.def.setSelectionValue( util.queryString('sid'), Base64.encode(JSON.stringify( values )) );");
                        sb.AppendLine("window.close();");

                        JavascriptCode = sb.ToString();
                    }
                }
            }
            else
            {
                // An invalid page clears any script, including a window.close that CheckPermission
                // set earlier in the same request.
                JavascriptCode = string.Empty;
            }
        }

        /// <summary>
        /// Page validation has run before this click handler fires, so Page.IsValid in
        /// SetParentWindow reflects the validators as the binders last set them.
        /// </summary>
        protected void btnSave_Click(object sender, System.EventArgs e)
        {
            SetParentWindow();
        }

        /// <summary>
        /// Returns the text unchanged when it is 'null' or parses as an invariant-culture decimal
        /// with optional sign, point and surrounding spaces, so it lands in the script as a bare
        /// number. Anything else becomes an escaped, quoted string. For example, '42' gives 42 and
        /// '-1.5' gives -1.5, while '', '1,000' and '1e3' come out quoted because separators and
        /// exponents are not allowed.
        /// </summary>
        private static string JsLiteral(string value)
        {
            decimal number;
            if (value == "null" || decimal.TryParse(value, NumberStyles.AllowLeadingWhite | NumberStyles.AllowTrailingWhite | NumberStyles.AllowLeadingSign | NumberStyles.AllowDecimalPoint, CultureInfo.InvariantCulture, out number))
                return value;
            return "\"" + HttpUtility.JavaScriptStringEncode(value) + "\"";
        }

        /// <summary>
        /// Reads the active panel's field type and entered value and sorts the value into a
        /// three-slot array [number, text, date]. Slots not set stay empty strings. Numeric kinds
        /// put the typed text in slot 0 as it is. Text and date kinds put it in slot 1 or 2 with
        /// 'null' in slot 0. Dropdowns split on whether the selected id is an integer.
        /// </summary>
        private string[] GetCurrentValue()
        {
            // Initialize var
            string[] returnValue = new string[3]{"","",""};
            string searchValue = string.Empty;
            string actualSearchValue = string.Empty;
            string actualSearchText = string.Empty;

            // Set searchValue
            string[] nameGroup = new string[] { "", "", "", "" };
            // nameGroup defaults to four empty segments, so with no field selected the switch
            // below matches no case and all three slots stay empty.
            if (ddlCriteriaType.SelectedValue == "1")
            {
                if (ddlAddressField.Visible && ddlAddressField.SelectedIndex >= 0)
                {
                    nameGroup = ddlAddressField.SelectedValue.Split("|".ToCharArray());
                }					
                if (ddlAddressValue.Visible && ddlAddressValue.SelectedIndex >= 0)
                {	
                    actualSearchText = ddlAddressValue.SelectedItem.Text;
                    actualSearchValue = ddlAddressValue.SelectedValue;
                }
				searchValue = txtAddressValue.Text;
                    
            }
            else if (ddlCriteriaType.SelectedValue == "2")
            {
                if (ddlCategoryField.Visible && ddlCategoryField.SelectedIndex >= 0)
                {
                    nameGroup = ddlCategoryField.SelectedValue.Split("|".ToCharArray());
                }
                if (ddlCategoryValue.Visible && ddlCategoryValue.SelectedIndex >= 0)
                {	
                    actualSearchText = ddlCategoryValue.SelectedItem.Text;
                    actualSearchValue = ddlCategoryValue.SelectedValue;
                }	
                searchValue = txtCategoryValue.Text;
            }
            else if (ddlCriteriaType.SelectedValue == "3")
            {
                if (ddlNewsletterField.Visible && ddlNewsletterField.SelectedIndex >= 0)
                {
                    nameGroup = ddlNewsletterField.SelectedValue.Split("|".ToCharArray());
                }
                if (ddlNewsletterValue.Visible && ddlNewsletterValue.SelectedIndex >= 0)
                {	
                    actualSearchText = ddlNewsletterValue.SelectedItem.Text;
                    actualSearchValue = ddlNewsletterValue.SelectedValue;

                }	
                searchValue = txtNewsletterValue.Text;
            }

            // Analysis group name
            if (nameGroup.Length >= 3)
            {
                switch (nameGroup[2].ToLower())
                {
                    case "birthday":
                    case "number":
                    case "int":
                    case "bit":
                        returnValue[0] = searchValue;
                        returnValue[1] = string.Empty;
                        returnValue[2] = string.Empty;
                        break;
                    // An integer id keeps both value and label: value '7' labelled 'Yes' gives
                    // ['7', 'Yes', '']. A non-integer id 'A' gives ['null', '', 'A'].
                    case "dropdown":
                        int nIsInt = 0;
                        if (int.TryParse(actualSearchValue, out nIsInt))
                        {
                            returnValue[0] = actualSearchValue;
                            returnValue[1] = actualSearchText;
                            returnValue[2] = string.Empty;
                        }
                        else
                        {
                            returnValue[0] = "null";
                            returnValue[1] = string.Empty;
                            returnValue[2] = actualSearchValue;
                        }
                        break;
                    case "text":
                        returnValue[0] = "null";
                        returnValue[1] = searchValue;
                        returnValue[2] = string.Empty;
                        break;
                    case "date":
                        returnValue[0] = "null";
                        returnValue[1] = string.Empty;
                        returnValue[2] = searchValue;
                        break;
                    // Reads txtAddressValue directly. A visible box holding an integer such as
                    // '15' gives ['15', '', '']. Non-integer text goes to the date slot with
                    // 'null' as the number. A hidden box means the month or week list is in use,
                    // so its value and text are taken.
                    case "day":
                        if (txtAddressValue.Visible)
                        {
                            int day = 0;
                            if(int.TryParse(txtAddressValue.Text,out day))
                            {
                                returnValue[0] = day.ToString();
                            }
                            else
                            {
                                returnValue[0] = "null";
                                returnValue[2] = searchValue;
                            }
                            returnValue[1] = string.Empty;
                        }
                        else
                        {
                            returnValue[0] = actualSearchValue;
                            returnValue[1] = actualSearchText;
                            returnValue[2] = string.Empty;
                        }
                        break;
                }
            }

            return returnValue;
        }

        /// <summary>
        /// Returns the field id, the first segment of the active panel's field value, or an empty
        /// string when nothing is selected or the type is not 1, 2 or 3. The three tests exclude
        /// one another because each checks a different type value.
        /// </summary>
        private string GetConditionField()
        {
             string result = string.Empty;
            if (ddlCriteriaType.SelectedValue== "1" && ddlAddressField.SelectedIndex >= 0)
                result = ddlAddressField.SelectedValue.Split("|".ToCharArray())[0];
            if (ddlCriteriaType.SelectedValue == "2" && ddlCategoryField.SelectedIndex >= 0)
                result = ddlCategoryField.SelectedValue.Split("|".ToCharArray())[0];
            if (ddlCriteriaType.SelectedValue == "3" && ddlNewsletterField.SelectedIndex >= 0)
                result = ddlNewsletterField.SelectedValue.Split("|".ToCharArray())[0];

            return result;
        }

        /// <summary>
        /// Returns the selected condition id of the active panel, or an empty string when none is
        /// selected or the type is not 1, 2 or 3.
        /// </summary>
        private string GetConditionFunction()
        {
            string result = string.Empty;

            if (ddlCriteriaType.SelectedValue == "1" && ddlAddressCondition.SelectedIndex >= 0)
                result = ddlAddressCondition.SelectedValue;
            if (ddlCriteriaType.SelectedValue == "2" && ddlCategoryCondition.SelectedIndex >= 0)
                result = ddlCategoryCondition.SelectedValue;
            if (ddlCriteriaType.SelectedValue == "3" && ddlNewsletterCondition.SelectedIndex >= 0)
                result = ddlNewsletterCondition.SelectedValue;

            return result;
        }

        /// <summary>
        /// Hides the value input and turns off the required check when the active panel's condition
        /// id is 9 or 10. For any other address condition it rebinds the address value controls in
        /// full. In the category and newsletter panels it only re-enables the required check when
        /// their text box is visible, and leaves visibility as it is.
        /// </summary>
        private void ActivateRequireValidate()
        {
            if (ddlCriteriaType.SelectedValue == "1")
            {
                if (ddlAddressCondition.Items.Count > 0 && ddlAddressCondition.SelectedIndex >= 0 &&
                    (ddlAddressCondition.SelectedValue == "9" || ddlAddressCondition.SelectedValue == "10")) // false, true
                {
                    vldRequire.Enabled = false;
                    txtAddressValue.Visible = false;
                    ddlAddressValue.Visible = false;
                    lblAddressValue.Visible = false;
                }
                else { BindAddressValue(); }
            }

            if (ddlCriteriaType.SelectedValue == "2" )
            {
                if (ddlCategoryCondition.Items.Count > 0 && ddlCategoryCondition.SelectedIndex >= 0 &&
                    (ddlCategoryCondition.SelectedValue == "9" || ddlCategoryCondition.SelectedValue == "10")) // false, true
                {
                    vldRequire.Enabled = false;
                    txtCategoryValue.Visible = false;
                    ddlCategoryValue.Visible = false;
                    lblCategoryValue.Visible = false;
                }
                else if (txtCategoryValue.Visible) 
                    vldRequire.Enabled = true;
            }

            if (ddlCriteriaType.SelectedValue == "3" )
            {
                if (ddlNewsletterCondition.Items.Count > 0 && ddlNewsletterCondition.SelectedIndex >= 0 &&
                    (ddlNewsletterCondition.SelectedValue == "9" || ddlNewsletterCondition.SelectedValue == "10")) // false, true
                {
                    vldRequire.Enabled = false;
                    txtNewsletterValue.Visible = false;
                    ddlNewsletterValue.Visible = false;
                    lblNewsletterValue.Visible = false;
                }
                else if (txtNewsletterValue.Visible) 
                    vldRequire.Enabled = true;
            }
        }

        /// <summary>
        /// Reads the SQLFunction column of one condition function row through a parameterised query
        /// on Utility.ConnString. A missing row gives null, and a database NULL gives DBNull, whose
        /// ToString is empty, so both return an empty string. BindAddressValueDay treats that empty
        /// string as a date condition because it contains no 'Day_'.
        /// </summary>
        private string GetFunctionById(int id)
        {
            string strSql = "SELECT SQLFunction FROM [_CUB_sys_ConditionFunction] WHERE _CUB_sys_ConditionFunction_id = @id";
            object val=SqlHelper.ExecuteScalar(Renmenex.ContentUpdate.Utility.ConnString, CommandType.Text, strSql, new SqlParameter("@id", id));
            if (val!=null) return val.ToString();
            return string.Empty;
        }
        #endregion

        #region "Permission"
        /// <summary>
        /// Loads the current contact's User and applies its AdditionalSelection level on every
        /// request, after any binding. Levels 1 and 2 lock the criteria type, hide save and delete,
        /// and disable every dropdown and text box directly inside the three panels. Level 2 then
        /// shows save again and re-enables the listed condition and value controls, leaving the
        /// field, category, outbox, template, newsletter and link lists locked. Level 0 only sets
        /// the closing script, and any other level changes nothing.
        /// </summary>
        private void CheckPermission()
        {
            // AdditionalSelection : (0)No, (1)View  > BASE, NEW; (2)Change > BAS, NEW, DEL, SAVE
            User cuUser = new User(Renmenex.ContentUpdate.Identity.ContactId);

            if(cuUser.AdditionalSelection == 1 || cuUser.AdditionalSelection == 2)
            {
                // disable and invisible edit control
                string[] withoutRight = new string[] {"ddlAddressCondition",
													  "ddlAddressValue",
													  "txtAddressValue",
													  "ddlCategoryCondition",
													  "ddlCategoryValue",
													  "txtCategoryValue",
													  "ddlNewsletterCondition",
													  "ddlNewsletterValue",
													  "txtNewsletterValue"};
                ddlCriteriaType.Enabled = false;
                btnSave.Visible = false;
                btnDelete.Visible = false;
                // Only direct children of each panel are visited; controls nested in further
                // containers inside a panel are not reached.
                foreach (Control _ctrl in pnlAddress.Controls)
                {
                    if (_ctrl is DropDownList)
                    {
                        ((DropDownList)_ctrl).Enabled = false;
                    }
                    if (_ctrl is TextBox)
                    {
                        ((TextBox)_ctrl).Enabled = false;
                    }
                }
                foreach (Control _ctrl in pnlCategory.Controls)
                {
                    if (_ctrl is DropDownList)
                    {
                        ((DropDownList)_ctrl).Enabled = false;
                    }
                    if (_ctrl is TextBox)
                    {
                        ((TextBox)_ctrl).Enabled = false;
                    }
                }
                foreach (Control _ctrl in pnlNewsletter.Controls)
                {
                    if (_ctrl is DropDownList)
                    {
                        ((DropDownList)_ctrl).Enabled = false;
                    }
                    if (_ctrl is TextBox)
                    {
                        ((TextBox)_ctrl).Enabled = false;
                    }
                }

                if(cuUser.AdditionalSelection == 2)
                {
                    btnSave.Visible = true;				    
					// Each ID is looked up with Page.FindControl. An ID that is not found gives
					// null, which fails both type tests, so the entry is passed over.
					foreach (string _ctrlID in withoutRight)
					{
						Control _rightCtrl = this.FindControl(_ctrlID);
						if (_rightCtrl is DropDownList) ((DropDownList)_rightCtrl).Enabled = true; 
						if (_rightCtrl is TextBox) ((TextBox)_rightCtrl).Enabled = true; 
					}
                }
            }
            else if(cuUser.AdditionalSelection == 0)
            {
                // The form stays fully enabled at this level; the only change is this script.
                JavascriptCode = "window.close();";
            }
        }
        #endregion
    }
}
