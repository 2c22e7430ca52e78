/*
 * Runs a four-step wizard that lets a user pick an existing contact search category or start a new
 * one, fill a contact-shaped form as search criteria, see the matching people or companies, and
 * then save the criteria as a category and give it a relation type. Page_Load reads the contact
 * type from a settings table or the ct query string and builds the labelling and contact helpers.
 * On the first request it also sets which form rows are visible, styles the obligatory fields and
 * fills every list. The step buttons move MultiView between indices 0 and 3, and
 * MultiView_ActiveViewChanged sets the tab styles and intro texts from the selected radio value,
 * where "-1" means a new category. One shared Contact object carries the form: fillContact copies
 * the controls into it before Search, Save or Update, and fillControls copies a loaded contact
 * back into the controls.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.Labelling;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact.UI.tool.Address.controls
{
    /// <summary>
    /// Several methods reach controls by name, joining the prefixes "row", "lbl", "txb" or "ddl" to
    /// a form field name from the database, and they swallow the exception when the lookup fails.
    /// Renaming a control in the markup therefore makes its field silently stop being shown,
    /// labelled or styled.
    /// </summary>
    public class ContactCategoriesSearchControl : System.Web.UI.UserControl
    {
        private Utility Util = new Utility();

        /// <summary>
        /// Both labelling helpers are rebuilt on every request with MaskLanguage. CULabelling
        /// supplies button, message and pager texts through getString, and DBLabelling supplies
        /// form field labels, panel titles and grid headers through GetString.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected Renmenex.Contact.Labelling DBLabelling;
        /// <summary>
        /// Shared working contact for the request. fillContact writes the form into it, Search,
        /// Save and Update act on what it holds, and Load replaces its values, so its state at any
        /// point is whatever the last of these calls left.
        /// </summary>
        protected Renmenex.Contact.Contact Contact;
        protected Formfield Formfield;
        /// <summary>
        /// Links each category topic to the contact record that stores its search criteria:
        /// getSearchID reads that contact id, setSearchID writes it, and ClearTopicContactList is
        /// used when a category is deleted.
        /// </summary>
        protected Categories contactCategories;
        /// <summary>
        /// Only created in GenerateButton_Click, for the category topic being assigned.
        /// </summary>
        protected SearchTopic searchTopic;

        /// <summary>
        /// Result of the last search. It is not kept across postbacks, so grid paging runs the
        /// search again instead of reusing it.
        /// </summary>
        protected DataSet DSSearch;
        /// <summary>
        /// Rows with "formfield" and "visible" columns that drive the row visibility for one
        /// contact type.
        /// </summary>
        protected DataSet DSVisibleFields;
        /// <summary>
        /// Rows naming the obligatory form fields whose text box or drop-down gets a highlighting
        /// CSS class.
        /// </summary>
        protected DataSet DSStyleFields;

        /// <summary>
        /// UI language id, used for every labelling helper and list source. It stays 0 when reading
        /// the identity's language throws.
        /// </summary>
        protected int MaskLanguage;
        /// <summary>
        /// Contact type as a string. "1" selects the person layout and grid, and any other value
        /// selects the company layout.
        /// </summary>
        protected string FormType;

        /// <summary>
        /// These prefix and intro texts are plain fields, so Labelling must set them on every
        /// request before an event handler reads them.
        /// </summary>
        protected string CategoriesLabel;
        protected string ViewPart2IntroUpdate;
        protected string ViewPart3IntroUpdate;
        protected string ViewPart2IntroNew;
        protected string ViewPart3IntroNew;

        /// <summary>
        /// The fields below are bound to the markup controls with the same ids. Several of them are
        /// also reached by name through FindControl, so their ids are part of the contract with the
        /// form field tables.
        /// </summary>
        protected Panel CategoryPanel;
        protected HtmlGenericControl CategoriesTitle;
        protected HtmlTableCell ViewTab1;
        protected LinkButton ViewPart1LinkButton;
        protected HtmlTableCell ViewTab2;
        protected LinkButton ViewPart2LinkButton;
        protected HtmlTableCell ViewTab3;
        protected LinkButton ViewPart3LinkButton;
        protected HtmlTableCell ViewTab4;
        protected LinkButton ViewPart4LinkButton;
        protected MultiView MultiView;
        protected View ViewPart1;
        protected HtmlGenericControl ViewPart1IntroLabel;
        protected RadioButtonList CategoriesRadioButtonList;
        protected Button ViewPart1NextButton;
        protected View ViewPart2;
        protected HtmlGenericControl ViewPart2IntroLabel;
        protected HtmlGenericControl ViewPart2CategoriesLabel;
        protected Button ViewPart2BackButton;
        protected Button ViewPart2NextButton;
        protected Button DeleteButton;
        /// <summary>
        /// Contact type switch buttons. setimbButtons hides the button for the current type and
        /// shows the button leading to the other type.
        /// </summary>
        protected ImageButton imbPersonTypeA;
        protected ImageButton imbPersonTypeB;
        protected ImageButton imbCompanyTypeB;
        protected ImageButton imbCompanyTypeA;
        /// <summary>
        /// Keeps the current contact type ("1" or "2" in this code) across postbacks. FormType is
        /// recomputed on each request, so fillContact, changeGrid and fillRelationType read this
        /// box instead.
        /// </summary>
        protected TextBox txbContactType;
        /// <summary>
        /// Id of the search contact loaded for an existing category. It is emptied when the form is
        /// cleared.
        /// </summary>
        protected TextBox txbContactID;
        protected Panel pnlPerson;
        protected HtmlGenericControl PersonTitleLabel;
        protected HtmlGenericControl Ul1;
        protected HtmlGenericControl rowCompany;
        protected Literal lblCompany;
        protected TextBox txbCompany;
        protected HtmlGenericControl rowSalutationID;
        protected Literal lblSalutationID;
        protected DropDownList ddlSalutationID;
        protected HtmlGenericControl rowTitleID;
        protected Literal lblTitleID;
        protected DropDownList ddlTitleID;
        protected HtmlGenericControl rowSurName;
        protected Literal lblSurName;
        protected TextBox txbSurName;
        protected HtmlGenericControl rowFirstName;
        protected Literal lblFirstName;
        protected TextBox txbFirstName;
        protected HtmlGenericControl rowadrMiddleName;
        protected Literal lbladrMiddleName;
        protected TextBox txbadrMiddleName;
        protected HtmlGenericControl rowPositionID;
        protected Literal lblPositionID;
        protected DropDownList ddlPositionID;
        protected HtmlGenericControl rowadrJob_position;
        protected Literal lbladrJob_position;
        protected TextBox txbadrJob_position;
        protected HtmlGenericControl rowJobID;
        protected Literal lbljobID;
        protected DropDownList ddlJobID;
        protected HtmlGenericControl rowadrJob;
        protected Literal lbladrJob;
        protected TextBox txbadrJob;
        protected HtmlGenericControl rowBranchID;
        protected Literal lblBranchID;
        protected DropDownList ddlBranchID;
        protected HtmlGenericControl rowadrBranch;
        protected Literal lbladrBranch;
        protected TextBox txbadrBranch;
        protected HtmlGenericControl rowEmployeeID;
        protected Literal lblEmployeeID;
        protected DropDownList ddlEmployeeID;
        protected HtmlGenericControl rowadrEmployee;
        protected Literal lbladrEmployee;
        protected TextBox txbadrEmployee;
        protected HtmlGenericControl rowDepartementID;
        protected Literal lblDepartementID;
        protected DropDownList ddlDepartementID;
        protected HtmlGenericControl rowadrDepartement;
        protected Literal lbladrDepartement;
        protected TextBox txbadrDepartement;
        protected HtmlGenericControl rowDateOfBirth;
        protected Literal lblDateOfBirth;
        protected TextBox txbDateOfBirth;
        protected HtmlGenericControl rowCompanyFormation;
        protected Literal lblCompanyFormation;
        protected TextBox txbCompanyFormation;
        protected HtmlGenericControl rowSexID;
        protected Literal lblSexID;
        protected DropDownList ddlSexID;
        protected HtmlGenericControl rowMaritalStatusID;
        protected Literal lblMaritalStatusID;
        protected DropDownList ddlMaritalStatusID;
        protected Panel pnlAddress;
        protected HtmlGenericControl AddressTitleLabel;
        protected HtmlGenericControl tblAddress;
        protected HtmlGenericControl rowAddress1;
        protected Literal lblAddress1;
        protected TextBox txbAddress1;
        protected HtmlGenericControl rowAddress2;
        protected Literal lblAddress2;
        protected TextBox txbAddress2;
        protected HtmlGenericControl rowPostBox;
        protected Literal lblPostBox;
        protected TextBox txbPostBox;
        protected HtmlGenericControl rowCountryCode;
        protected Literal lblCountryCode;
        protected DropDownList ddlCountryCode;
        protected HtmlGenericControl rowPostalCode;
        protected Literal lblPostalCode;
        protected TextBox txbPostalCode;
        protected HtmlGenericControl rowCity;
        protected Literal lblCity;
        protected TextBox txbCity;
        protected HtmlGenericControl rowRegion;
        protected Literal lblRegion;
        protected TextBox txbRegion;
        protected HtmlGenericControl rowadrRegionID;
        protected Literal lbladrRegionID;
        protected DropDownList ddladrRegionID;
        protected HtmlGenericControl rowadrDistrict;
        protected Literal lbladrDistrict;
        protected TextBox txbadrDistrict;
        protected HtmlGenericControl rowadrDistrictID;
        protected Literal lbladrDistrictID;
        protected DropDownList ddladrDistrictID;
        protected Panel pnlContact;
        protected HtmlGenericControl ContactTitleLabel;
        protected HtmlGenericControl tblContact;
        protected HtmlGenericControl rowPhone;
        protected Literal lblPhone;
        protected TextBox txbPhone;
        protected HtmlGenericControl rowPhoneCompany;
        protected Literal lblPhoneCompany;
        protected TextBox txbPhoneCompany;
        protected HtmlGenericControl rowadrPhone3;
        protected Literal lbladrPhone3;
        protected TextBox txbadrPhone3;
        protected HtmlGenericControl rowadrPhone4;
        protected Literal lbladrPhone4;
        protected TextBox txbadrPhone4;
        protected HtmlGenericControl rowadrPhone5;
        protected Literal lbladrPhone5;
        protected TextBox txbadrPhone5;
        protected HtmlGenericControl rowMobile;
        protected Literal lblMobile;
        protected TextBox txbMobile;
        protected HtmlGenericControl rowFax;
        protected Literal lblFax;
        protected TextBox txbFax;
        protected HtmlGenericControl rowEmail;
        protected Literal lblEmail;
        protected TextBox txbEmail;
        protected HtmlGenericControl rowadrEmail2;
        protected Literal lbladrEmail2;
        protected TextBox txbadrEmail2;
        protected HtmlGenericControl rowWeb;
        protected Literal lblWeb;
        protected TextBox txbWeb;
        protected HtmlGenericControl rowadrWeb2;
        protected Literal lbladrWeb2;
        protected TextBox txbadrWeb2;
        protected Panel pnlInfo;
        protected HtmlGenericControl InfoTitleLabel;
        protected HtmlGenericControl tblInfo;
        protected HtmlGenericControl rowLanguageID;
        protected Literal lblLanguageID;
        protected DropDownList ddlLanguageID;
        protected HtmlGenericControl rowMailFormatID;
        protected Literal lblMailFormatID;
        protected DropDownList ddlMailFormatID;
        protected HtmlGenericControl rowContactStatus;
        protected Literal lblContactStatus;
        protected DropDownList ddlContactStatus;
        protected HtmlGenericControl rowTestRecipient;
        protected Literal lblTestRecipient;
        protected CheckBox ckbTestRecipient;
        protected HtmlGenericControl rowPartner;
        protected Literal lblPartner;
        protected CheckBox chbPartner;
        protected HtmlGenericControl rowadrSupplement1;
        protected Literal lbladrSupplement1;
        protected TextBox txbadrSupplement1;
        protected HtmlGenericControl rowadrSupplement2;
        protected Literal lbladrSupplement2;
        protected TextBox txbadrSupplement2;
        protected HtmlGenericControl rowadrSupplement3;
        protected Literal lbladrSupplement3;
        protected TextBox txbadrSupplement3;
        protected HtmlGenericControl rowadrSupplement4;
        protected Literal lbladrSupplement4;
        protected TextBox txbadrSupplement4;
        protected HtmlGenericControl rowadrSupplement5;
        protected Literal lbladrSupplement5;
        protected TextBox txbadrSupplement5;
        protected HtmlGenericControl rowadrSupplementID1;
        protected Literal lbladrSupplementID1;
        protected DropDownList ddladrSupplementID1;
        protected HtmlGenericControl rowadrSupplementID2;
        protected Literal lbladrSupplementID2;
        protected DropDownList ddladrSupplementID2;
        protected HtmlGenericControl rowadrSupplementID3;
        protected Literal lbladrSupplementID3;
        protected DropDownList ddladrSupplementID3;
        protected HtmlGenericControl rowadrSupplementID4;
        protected Literal lbladrSupplementID4;
        protected DropDownList ddladrSupplementID4;
        protected HtmlGenericControl rowComment;
        protected Literal lblComment;
        protected TextBox txbComment;
        protected View ViewPart3;
        protected HtmlGenericControl ViewPart3IntroLabel;
        protected HtmlGenericControl ViewPart3CategoriesLabel;
        /// <summary>
        /// List item holding the new category name box. SearchContacts shows it only when a new
        /// category is being created.
        /// </summary>
        protected HtmlGenericControl NewLi;
        protected HtmlGenericControl NewCategoriesLabel;
        /// <summary>
        /// Name of the category to create. For an existing category, SearchContacts fills it with
        /// the label prefix and the category name instead.
        /// </summary>
        protected TextBox CategoriesTextBox;
        protected Button ViewPart3BackButton;
        protected Button ViewPart3NextButton;
        /// <summary>
        /// Shows the search hit count that changeGrid builds.
        /// </summary>
        protected Label SearchMessageLabel;
        protected GridView PeopleGrid;
        protected GridView CompaniesGrid;
        protected View ViewPart4;
        protected HtmlGenericControl ViewPart4IntroLabel;
        protected HtmlGenericControl ViewPart4CategoriesLabel;
        protected HtmlGenericControl CategoryContactLabel;
        /// <summary>
        /// Relation type choice for step 4. fillRelationType fills it, and GenerateButton_Click
        /// writes the chosen value onto the category.
        /// </summary>
        protected DropDownList CategoryContactDropDown;
        protected Button ViewPart4BackButton;
        protected Button GenerateButton;
        /// <summary>
        /// Delete confirmation panel. It is shown by DeleteButton_Click and hidden again by
        /// DeleteCancelButton_Click.
        /// </summary>
        protected HtmlGenericControl DeletePanel;
        protected HtmlGenericControl DeleteTitleLabel;
        protected ImageButton DeleteCloseImageButton;
        protected HtmlGenericControl DeleteTextLabel;
        protected HtmlGenericControl DeleteCategoryLabel;
        protected Button DeleteDeleteButton;
        protected Button DeleteCancelButton;

        /// <summary>
        /// Runs on every request, postbacks included. The helpers and label texts are rebuilt each
        /// time, while form values, list items and the active view survive in view state, so only
        /// the first-load block fills lists and sets the type.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            MaskLanguage = 0;
            // An exception while reading the identity's language is swallowed, and the default of
            // 0 stays in use.
            try { MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId; }
            catch { }

            // The "1" is overwritten at once by the AddressType setting. A non-empty ct query
            // value overrides both, so ct=2 gives FormType "2" whatever the setting holds.
            FormType = "1";
            FormType = Renmenex.Contact.DB.GetScalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = N'AddressType'").ToString();
            if (Request.QueryString["ct"] != null && Request.QueryString["ct"] != "")
                FormType = Request.QueryString["ct"];
            
            contactCategories = new Renmenex.Contact.Categories();

            // The labelling helpers must exist before Labelling() runs, because it reads texts
            // from both of them.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            DBLabelling = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
            Contact = new Renmenex.Contact.Contact();
            Formfield = new Renmenex.Contact.Formfield();

            Labelling();

            // The first request only: start at step 1 and load the form for FormType. Later
            // requests keep the current state.
            if (!Page.IsPostBack)
            {
                MultiView.ActiveViewIndex = 0;
                // Stores the type in a control so that it survives postbacks. Handlers later
                // switch the type through the image buttons, and FormType does not see that
                // change.
                txbContactType.Text = FormType;

                // The visible-field query is called with the type plus one, while the
                // obligatory-field query gets the type unchanged. For FormType "1" that means
                // VisibleFields(2) and ObligatoryFields(1).
                fieldLoad(FormType);
                setStyleFields(Convert.ToInt32(FormType));
                // Binds the category radio list and every drop-down list, each with its "-1"
                // placeholder, and resets the relation type list.
                fillFields();

                // Person type shows imbPersonTypeB and imbCompanyTypeA. Any other type shows
                // imbPersonTypeA and imbCompanyTypeB.
                if (FormType == "1")
                    setimbButtons(false, true, true, false);
                else
                    setimbButtons(true, false, false, true);
            }
        }

        /// <summary>
        /// Sets the fixed step, button and intro texts and the language-dependent texts taken from
        /// both labelling helpers. It runs before any event handler of the request, so the string
        /// fields it fills are ready when the handlers read them.
        /// </summary>
        private void Labelling()
        {
            CategoriesTitle.InnerText = "Kategorie erstellen / anpassen / zuteilen";

            ViewPart1LinkButton.Text = "1. Schritt";
            ViewPart2LinkButton.Text = "2. Schritt";
            ViewPart3LinkButton.Text = "3. Schritt";
            ViewPart4LinkButton.Text = "4. Schritt";

            ViewPart1IntroLabel.InnerHtml = "Wählen Sie, ob Sie eine neue Kategorie erstellen oder eine bestehende Kategorie anpassen möchten.";
            ViewPart1NextButton.Text = "weiter";
            
            CategoriesLabel = "gewählte Kategorie: ";
            ViewPart2IntroUpdate = "Die Kategorie kann hier angepasst oder gelöscht werden.";
            ViewPart2IntroNew = "Geben Sie eine Suchkriterium ein und klicken Sie auf \"weiter\"";
            DeleteButton.Text = CULabelling.getString("DeleteButton");
            ViewPart2BackButton.Text = "zurück";
            ViewPart2NextButton.Text = "weiter";

            ViewPart3IntroUpdate = "Überprüfen Sie das Suchresultat...";
            ViewPart3IntroNew = "Überprüfen Sie das Suchresultat und geben Sie einen Name für die zu erstellende Kategorie ein";
            NewCategoriesLabel.InnerText = CULabelling.getString("NewCategoryLabel");
            ViewPart3BackButton.Text = "zurück";
            ViewPart3NextButton.Text = "weiter";

            PersonTitleLabel.InnerText = DBLabelling.GetString("pnlPerson");
            AddressTitleLabel.InnerText = DBLabelling.GetString("pnlAddress");
            ContactTitleLabel.InnerText = DBLabelling.GetString("pnlContact");
            InfoTitleLabel.InnerText = DBLabelling.GetString("pnlInfo");

            // Grid headers are set by column position. PeopleGrid needs at least five columns and
            // CompaniesGrid at least four in the markup, in this order, or indexing the columns
            // throws.
            PeopleGrid.Columns[0].HeaderText = DBLabelling.GetString("SurName");
            PeopleGrid.Columns[1].HeaderText = DBLabelling.GetString("FirstName");
            PeopleGrid.Columns[2].HeaderText = DBLabelling.GetString("City");
            PeopleGrid.Columns[3].HeaderText = DBLabelling.GetString("EMail");
            PeopleGrid.Columns[4].HeaderText = "";

            CompaniesGrid.Columns[0].HeaderText = DBLabelling.GetString("Company");
            CompaniesGrid.Columns[1].HeaderText = DBLabelling.GetString("Address1");
            CompaniesGrid.Columns[2].HeaderText = DBLabelling.GetString("City");
            CompaniesGrid.Columns[3].HeaderText = "";

            ViewPart4IntroLabel.InnerText = "Wählen Sie einen Personentyp aus und starten Sie die Zuteilung";
            CategoryContactLabel.InnerText = "Type";
            ViewPart4BackButton.Text = "zurück";
            GenerateButton.Text = "zuteilen";

            // Texts for the delete confirmation panel that DeleteButton_Click shows.
            DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");
            DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            DeleteDeleteButton.Text = CULabelling.getString("DeleteButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");
        }

        /// <summary>
        /// Shows or hides the form's drop-down lists and the relation type list together.
        /// DeleteButton_Click hides them while the delete confirmation panel is up, and
        /// DeleteCancelButton_Click shows them again.
        /// </summary>
        private void ShowDropDowns(bool show)
        {
            //Person
            ddlSalutationID.Visible = show;
            ddlTitleID.Visible = show;
            ddlPositionID.Visible = show;
            ddlJobID.Visible = show;
            ddlBranchID.Visible = show;
            ddlEmployeeID.Visible = show;
            ddlDepartementID.Visible = show;
            ddlSexID.Visible = show;
           ddlMaritalStatusID.Visible = show;
            //Address & Contact
            ddlCountryCode.Visible = show;
            ddladrRegionID.Visible = show;
            ddladrDistrictID.Visible = show;
            //Info
            ddlLanguageID.Visible = show;
            ddlMailFormatID.Visible = show;
            ddlContactStatus.Visible = show;
            ddladrSupplementID1.Visible = show;
            ddladrSupplementID2.Visible = show;
            ddladrSupplementID3.Visible = show;
            ddladrSupplementID4.Visible = show;
            
            CategoryContactDropDown.Visible = show;
        }

        /*
         *         1.Step            2.Step            3.Step            4.Step
         * 0:  1. Kategorie
         *     ANSCHL           -                 -                 -
         * 1:  (NEU)                2.Suche
         *                      -                 3.Suchresultat    4.Zuteilung
         */
        #region "MultiView"
        protected void MultiView_ActiveViewChanged(object sender, EventArgs e)
        {
            // Keeps the tabs in step with the view index. Links up to the current step are
            // enabled, later ones are disabled, and only the current tab gets "activetab"; at
            // index 2, for example, links 1 to 3 are enabled and link 4 is not. A selected radio
            // value other than "-1" chooses the update intro and shows the category name, while
            // "-1" chooses the new-category intro.
            switch (MultiView.ActiveViewIndex)
            {
                case 1:
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "passivetab";
                    ViewPart2LinkButton.Enabled = true;
                    ViewTab2.Attributes["class"] = "activetab";
                    ViewPart3LinkButton.Enabled = false;
                    ViewTab3.Attributes["class"] = "passivetab";
                    ViewPart4LinkButton.Enabled = false;
                    ViewTab4.Attributes["class"] = "passivetab";
                    if (CategoriesRadioButtonList.SelectedValue != "-1"){
                        ViewPart2IntroLabel.InnerHtml = ViewPart2IntroUpdate;
                        // SelectedItem is non-null here because a value other than "-1" means an
                        // existing item is selected.
                        ViewPart2CategoriesLabel.InnerText = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;}
                    else
                        ViewPart2IntroLabel.InnerHtml = ViewPart2IntroNew;
                    break;
                case 2:
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "passivetab";
                    ViewPart2LinkButton.Enabled = true;
                    ViewTab2.Attributes["class"] = "passivetab";
                    ViewPart3LinkButton.Enabled = true;
                    ViewTab3.Attributes["class"] = "activetab";
                    ViewPart4LinkButton.Enabled = false;
                    ViewTab4.Attributes["class"] = "passivetab";
                    if (CategoriesRadioButtonList.SelectedValue != "-1"){
                        ViewPart3IntroLabel.InnerHtml = ViewPart3IntroUpdate;
                        ViewPart3CategoriesLabel.InnerText = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;}
                    else
                        ViewPart3IntroLabel.InnerHtml = ViewPart3IntroNew;
                    break;
                case 3:
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "passivetab";
                    ViewPart2LinkButton.Enabled = true;
                    ViewTab2.Attributes["class"] = "passivetab";
                    ViewPart3LinkButton.Enabled = true;
                    ViewTab3.Attributes["class"] = "passivetab";
                    ViewPart4LinkButton.Enabled = true;
                    ViewTab4.Attributes["class"] = "activetab";
                    // Step 4 only refreshes the category name. Its intro text was set in
                    // Labelling.
                    if (CategoriesRadioButtonList.SelectedValue != "-1")
                        ViewPart4CategoriesLabel.InnerText = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;
                    break;
                // Index 0 and any unexpected index go back to step 1. The category name labels are
                // blanked so that a later new-category run does not show the previous name.
                default:
                    ViewPart1LinkButton.Enabled = true;
                    ViewTab1.Attributes["class"] = "activetab";
                    ViewPart2LinkButton.Enabled = false;
                    ViewTab2.Attributes["class"] = "passivetab";
                    ViewPart3LinkButton.Enabled = false;
                    ViewTab3.Attributes["class"] = "passivetab";
                    ViewPart4LinkButton.Enabled = false;
                    ViewTab4.Attributes["class"] = "passivetab";
                    ViewPart2CategoriesLabel.InnerText = "";
                    ViewPart3CategoriesLabel.InnerText = "";
                    ViewPart4CategoriesLabel.InnerText = "";
                    break;
            }
        }

        /// <summary>
        /// Going back to step 1 rebuilds every list through fillFields. This resets the radio
        /// selection to "-1" and every drop-down to its placeholder, while the text boxes keep
        /// their content.
        /// </summary>
        protected void ViewPart1LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 0;
            fillFields();
        }

        /// <summary>
        /// The tab links only switch the view. Form values and grid contents stay as they were.
        /// </summary>
        protected void ViewPart2LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
        }

        protected void ViewPart3LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 2;
        }

        protected void ViewPart4LinkButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 3;
        }

        /// <summary>
        /// For an existing category, the stored search contact id is looked up. A non-empty id
        /// loads that contact into the form, rebuilds the relation type list and offers Delete. An
        /// empty id, or the new-category choice, clears the form and hides Delete so that step 2
        /// starts blank.
        /// </summary>
        protected void ViewPart1NextButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
            if (CategoriesRadioButtonList.SelectedValue != "-1")
            {
                // The lookup result is turned into a string, so the emptiness test below works on
                // that string form.
                string ContactID = contactCategories.getSearchID(CategoriesRadioButtonList.SelectedValue).ToString();
                if (ContactID != "")
                { fillControls(ContactID); fillRelationType(); DeleteButton.Visible = true; }
                else
                { txbContactID.Text = ""; clearContent(); DeleteButton.Visible = false; }
            }
            else
            { txbContactID.Text = ""; clearContent(); DeleteButton.Visible = false; }
        }

        /// <summary>
        /// Moves to step 3 and searches with the current form values as criteria.
        /// </summary>
        protected void ViewPart2NextButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 2;
            SearchContacts();
        }

        protected void ViewPart2BackButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 0;
            fillFields();
        }

        /// <summary>
        /// Stays on step 2 and asks for confirmation, naming the selected category. Delete is only
        /// made visible after an existing category is loaded, so SelectedItem points to a real
        /// category here.
        /// </summary>
        protected void DeleteButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
            DeleteCategoryLabel.InnerText = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;
            DeletePanel.Visible = true;
            // The drop-downs are hidden while the confirmation panel is shown and are restored by
            // DeleteCancelButton_Click.
            ShowDropDowns(false);
        }

        /// <summary>
        /// Saves the step 2 criteria either onto the selected category or as a new one, then moves
        /// to step 4.
        /// </summary>
        protected void ViewPart3NextButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 3;
            // Reset to "0" before saving. UpdateCategories or a successful NewCategories replaces
            // it with the category topic id, so "0" afterwards means nothing was created, for
            // example because the name was empty or already taken.
            ViewState.Add("CatTopicID", "0");
            if (CategoriesRadioButtonList.SelectedValue != "-1")
                UpdateCategories();
            else
                NewCategories();
            CategoriesTextBox.Text = "";
            // fillFields rebuilds the radio list and selects "-1". The stored id then reselects
            // the saved category so that step 4 and GenerateButton_Click act on it.
            fillFields();
            if(ViewState["CatTopicID"].ToString() != "0")
                CategoriesRadioButtonList.SelectedValue = ViewState["CatTopicID"].ToString();
        }

        protected void ViewPart3BackButton_Click(object sender, EventArgs e)
        {
            // Back to step 2, discarding any category name typed in step 3.
            MultiView.ActiveViewIndex = 1;
            CategoriesTextBox.Text = "";
        }

        /// <summary>
        /// Copies the form into Contact, searches and binds the result to the grid for the current
        /// type. For an existing category the name box shows the category instead of asking for a
        /// new name.
        /// </summary>
        protected void SearchContacts()
        {
            fillContact();
            DSSearch = Contact.Search();
            changeGrid(DSSearch);
            if (CategoriesRadioButtonList.SelectedValue != "-1")
            {
                CategoriesTextBox.Text = CategoriesLabel + CategoriesRadioButtonList.SelectedItem.Text;
                NewLi.Visible = false;
            }
            else
            {
                NewLi.Visible = true;
            }
        }

        /// <summary>
        /// Acts only when both a relation type and an existing category are chosen. It writes the
        /// type value onto the category topic row and then has SearchTopic assign contacts for that
        /// topic. Both values go through Convert.ToInt32 before they are joined into the statement,
        /// so a non-numeric value throws instead of reaching the database. On a type "2" form, for
        /// example, choosing "Personen" writes type 1.
        /// </summary>
        protected void GenerateButton_Click(object sender, EventArgs e)
        {
            //type
            if (CategoryContactDropDown.SelectedValue != "-1" && CategoriesRadioButtonList.SelectedValue != "-1")
            {
                Renmenex.Contact.DB.Execute("UPDATE NL_CATEGORIES_TOPICS SET type = " + Convert.ToInt32(CategoryContactDropDown.SelectedValue) + " WHERE (categories_topics_id = " + Convert.ToInt32(CategoriesRadioButtonList.SelectedValue) + ")");
                searchTopic = new SearchTopic(Convert.ToInt32(CategoriesRadioButtonList.SelectedValue));
                searchTopic.SetCategories();
            }
        }

        /// <summary>
        /// Back to the search result step. The grid keeps its last bound rows through view state.
        /// </summary>
        protected void ViewPart4BackButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 2;
        }

        /// <summary>
        /// Closes the confirmation panel without deleting, stays on step 2 and restores the
        /// drop-downs.
        /// </summary>
        protected void DeleteCancelButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
            ShowDropDowns(true);
            DeletePanel.Visible = false;
        }

        /// <summary>
        /// Clears the contact list of the selected category topic when it is an existing one. It
        /// then redirects to the same URL, query string included, so the next GET request reloads
        /// the wizard at step 1 with fresh lists.
        /// </summary>
        protected void DeleteDeleteButton_Click(object sender, EventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
            if (CategoriesRadioButtonList.SelectedValue != "-1")
            {
                contactCategories.ClearTopicContactList(CategoriesRadioButtonList.SelectedValue);
            }
            // Response.Redirect ends the current response, so nothing after it in this request
            // runs.
            Response.Redirect(Request.Url.AbsoluteUri);
        }
        #endregion

        /*
         * Person:          CA, CB
         * Company:         FA, FB
         */
        #region "imbButtons"
        private void changetype(string type)
        {
            DSVisibleFields = Formfield.VisibleFields(Convert.ToInt32(type) + 1);
            for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++)
            {
                setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
            }
        }

        //Person
        protected void imbType_CA_Click(object sender, ImageClickEventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
            clearContent();
            changetype("1");
            txbContactType.Text = "1";
            setimbButtons(false, true, true, false);
        }
        //Company
        protected void imbType_FA_Click(object sender, ImageClickEventArgs e)
        {
            MultiView.ActiveViewIndex = 1;
            clearContent();
            changetype("2");
            txbContactType.Text = "2";
            setimbButtons(true, false, false, true);
        }

        /// <summary>
        /// Sets the visibility of each of the four type buttons from its own flag.
        /// </summary>
        private void setimbButtons(bool CA, bool CB, bool FA, bool FB)
        {
            imbPersonTypeA.Visible = CA;
            imbPersonTypeB.Visible = CB;
            imbCompanyTypeA.Visible = FA;
            imbCompanyTypeB.Visible = FB;
        }
        #endregion

        #region "Load Fields/Labels & Set Styles & Status"
        /// <summary>
        /// Form must be a numeric string, since Convert.ToInt32 throws on anything else. Each
        /// returned row sets one row's visibility and label.
        /// </summary>
        private void fieldLoad(string Form)
        {
            DSVisibleFields = Formfield.VisibleFields(Convert.ToInt32(Form) + 1);
            for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++)
            {
                setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
            }
        }

        /// <summary>
        /// For the field name "City", the row is rowCity and the label is lblCity. A missing row or
        /// label makes FindControl return null, and the resulting exception is swallowed, so fields
        /// without controls in this form are skipped. The row's visibility is set before the label
        /// lookup, so a missing label still leaves the row shown or hidden.
        /// </summary>
        private void setVisibleFields(string row, bool visible)
        {
            try
            {
                ((Control)this.FindControl("row" + row)).Visible = visible;
                ((Literal)this.FindControl("lbl" + row)).Text = DBLabelling.GetString(row);
            }
            catch (Exception ex)
            {

            }

        }

        /// <summary>
        /// Each obligatory field is tried first as a text box and then as a drop-down with the same
        /// name. The lookup that finds no control throws and is swallowed, so a field such as
        /// "SurName" gets the "TextBox" class on txbSurName and nothing else.
        /// </summary>
        private void setStyleFields(int contacttype)
        {
            DSStyleFields = Formfield.ObligatoryFields(contacttype);
            for (int i = 0; i < DSStyleFields.Tables[0].Rows.Count; i++)
            {
                string FormfieldName = DSStyleFields.Tables[0].Rows[i]["formfield"].ToString();
                try
                {
                    ((TextBox)this.FindControl("txb" + FormfieldName)).CssClass = "TextBox";
                }
                catch (Exception exc)
                { }
                try
                {
                    ((DropDownList)this.FindControl("ddl" + FormfieldName)).CssClass = "DropDown";
                }
                catch (Exception exc)
                { }
            }
        }
        #endregion
        
        #region "Fill Fields"
        /// <summary>
        /// Rebuilds the step 4 relation type list with a "-" placeholder of "-1" followed by three
        /// options. On a type "2" form the values are 1, 0 and 4; on any other form they are 0, 2
        /// and 3. GenerateButton_Click writes the chosen value onto the category topic.
        /// </summary>
        private void fillRelationType()//initialisiert das Relation TyoeDDL in der Step 04 Seite
        {
            CategoryContactDropDown.Items.Clear();
            CategoryContactDropDown.AppendDataBoundItems = true;
            CategoryContactDropDown.Items.Insert(0, new ListItem("-", "-1"));
            // Clearing the selection makes the placeholder the item shown.
            CategoryContactDropDown.SelectedIndex = -1;

            if (txbContactType.Text == "2")
            {
                CategoryContactDropDown.Items.Insert(1, new ListItem("Personen", "1"));
                CategoryContactDropDown.Items.Insert(2, new ListItem("Firmen", "0"));
                CategoryContactDropDown.Items.Insert(3, new ListItem("Firmen und Personen", "4"));
            }
            else
            {
                CategoryContactDropDown.Items.Insert(1, new ListItem("Personen", "0"));
                CategoryContactDropDown.Items.Insert(2, new ListItem("Firmen", "2"));
                CategoryContactDropDown.Items.Insert(3, new ListItem("Personen und Firmen", "3"));
            }
        }

        /// <summary>
        /// The hit count is the total number of rows found, not the rows on the current page. Type
        /// "1" binds PeopleGrid and any other type binds CompaniesGrid, and the unused grid is
        /// hidden. DataKeyNames requires the search result to have a contact_id column.
        /// </summary>
        private void changeGrid(DataSet DSSearch)
        {
            SearchMessageLabel.Text = CULabelling.getString("SearchCountLabel") + " " + Convert.ToString(DSSearch.Tables[0].Rows.Count);
            if (txbContactType.Text == "1")
            {
                PeopleGrid.Visible = true;
                PeopleGrid.DataKeyNames = new string[] { "contact_id" }; 
                PeopleGrid.DataSource = DSSearch;
                PeopleGrid.DataBind();
                CompaniesGrid.Visible = false;
            }
            else
            {
                CompaniesGrid.Visible = true;
                CompaniesGrid.DataKeyNames = new string[] { "contact_id" };
                CompaniesGrid.DataSource = DSSearch;
                CompaniesGrid.DataBind();
                PeopleGrid.Visible = false;
            }
        }


        /// <summary>
        /// Rebuilds the category radio list and every drop-down of the form. Each list is cleared
        /// first because AppendDataBoundItems keeps existing items on DataBind, so repeated calls
        /// would otherwise pile up duplicate entries. Each list then gets a "-" placeholder of "-1"
        /// at index 0 and no selection. The relation type list is rebuilt last.
        /// </summary>
        private void fillFields()
        {
            Categories CategoriesList = new Categories();
            CategoriesList.Load();
            CategoriesRadioButtonList.Items.Clear();
            CategoriesRadioButtonList.AppendDataBoundItems = true;
            CategoriesRadioButtonList.DataSource = CategoriesList.ContactSearchCategoryList;
            CategoriesRadioButtonList.DataValueField = "CatTopicID";
            CategoriesRadioButtonList.DataTextField = "Topic";
            CategoriesRadioButtonList.DataBind();
            // The new-category entry is inserted after binding so that it comes first. Selecting
            // it makes "-1", the new-category case, the default for every later check.
            CategoriesRadioButtonList.Items.Insert(0, new ListItem("neue Kategorie erstellen","-1"));
            CategoriesRadioButtonList.SelectedValue = "-1";

            // The class goes on the selected item, which at this point is always the new-category
            // entry.
            CategoriesRadioButtonList.SelectedItem.Attributes.Add("class", "NewEntryRow");

            ddlSalutationID.Items.Clear();
            ddlSalutationID.AppendDataBoundItems = true;
            ddlSalutationID.DataSource = new Salutations(false, MaskLanguage);
            ddlSalutationID.DataBind();
            // The placeholder gives fillContact a "-1" value when nothing is chosen, and
            // SelectedIndex -1 makes the list show that first item.
            ddlSalutationID.Items.Insert(0, new ListItem("-", "-1"));
            ddlSalutationID.SelectedIndex = -1;

            ddlCountryCode.Items.Clear();
            ddlCountryCode.AppendDataBoundItems = true;
            ddlCountryCode.DataSource = new Countries(MaskLanguage, false);
            ddlCountryCode.DataBind();
            ddlCountryCode.Items.Insert(0, new ListItem("-", "-1"));
            ddlCountryCode.SelectedIndex = -1;

            ContentUpdate.Languages Languages = new ContentUpdate.Languages();
            Languages.Load(0);
            ddlLanguageID.Items.Clear();
            ddlLanguageID.AppendDataBoundItems = true;
            ddlLanguageID.DataSource = Languages;
            ddlLanguageID.DataBind();
            ddlLanguageID.Items.Insert(0, new ListItem("-", "-1"));
            ddlLanguageID.SelectedIndex = -1;

            ddlSalutationID.Items.Clear();
            ddlSalutationID.AppendDataBoundItems = true;
            ddlSalutationID.DataSource = new Salutations(false, MaskLanguage);
            ddlSalutationID.DataBind();
            ddlSalutationID.Items.Insert(0, new ListItem("-", "-1"));
            ddlSalutationID.SelectedIndex = -1;

            ddlTitleID.Items.Clear();
            ddlTitleID.AppendDataBoundItems = true;
            ddlTitleID.DataSource = new Titles(MaskLanguage, false);
            ddlTitleID.DataBind();
            ddlTitleID.Items.Insert(0, new ListItem("-", "-1"));
            ddlTitleID.SelectedIndex = -1;

            ddlPositionID.Items.Clear();
            ddlPositionID.AppendDataBoundItems = true;
            ddlPositionID.DataSource = new Positions(MaskLanguage, false);
            ddlPositionID.DataBind();
            ddlPositionID.Items.Insert(0, new ListItem("-", "-1"));
            ddlPositionID.SelectedIndex = -1;

            ddlJobID.Items.Clear();
            ddlJobID.AppendDataBoundItems = true;
            ddlJobID.DataSource = new Jobs(MaskLanguage, false);
            ddlJobID.DataBind();
            ddlJobID.Items.Insert(0, new ListItem("-", "-1"));
            ddlJobID.SelectedIndex = -1;

            ddlBranchID.Items.Clear();
            ddlBranchID.AppendDataBoundItems = true;
            ddlBranchID.DataSource = new Branches(MaskLanguage, false);
            ddlBranchID.DataBind();
            ddlBranchID.Items.Insert(0, new ListItem("-", "-1"));
            ddlBranchID.SelectedIndex = -1;

            ddlEmployeeID.Items.Clear();
            ddlEmployeeID.AppendDataBoundItems = true;
            ddlEmployeeID.DataSource = new EmployeeNumbers();
            ddlEmployeeID.DataBind();
            ddlEmployeeID.Items.Insert(0, new ListItem("-", "-1"));
            ddlEmployeeID.SelectedIndex = -1;

            ddlDepartementID.Items.Clear();
            ddlDepartementID.AppendDataBoundItems = true;
            ddlDepartementID.DataSource = new Departments(MaskLanguage, false);
            ddlDepartementID.DataBind();
            ddlDepartementID.Items.Insert(0, new ListItem("-", "-1"));
            ddlDepartementID.SelectedIndex = -1;

            ddlSexID.Items.Clear();
            ddlSexID.AppendDataBoundItems = true;
            ddlSexID.DataSource = new Sexes(MaskLanguage, false);
            ddlSexID.DataBind();
            ddlSexID.Items.Insert(0, new ListItem("-", "-1"));
            ddlSexID.SelectedIndex = -1;
            
            ddlMailFormatID.Items.Clear();
            ddlMailFormatID.AppendDataBoundItems = true;
            ddlMailFormatID.DataSource = new MailFormats(false);
            ddlMailFormatID.DataBind();
            ddlMailFormatID.Items.Insert(0, new ListItem("-", "-1"));
            ddlMailFormatID.SelectedIndex = -1;

            ddlContactStatus.Items.Clear();
            ddlContactStatus.AppendDataBoundItems = true;
            ddlContactStatus.DataSource = new ContactStates(MaskLanguage);
            ddlContactStatus.DataBind();
            ddlContactStatus.Items.Insert(0, new ListItem("-", "-1"));
            ddlContactStatus.SelectedIndex = -1;

            ddladrRegionID.Items.Clear();
            ddladrRegionID.AppendDataBoundItems = true;
            ddladrRegionID.DataSource = new Regions(MaskLanguage, false);
            ddladrRegionID.DataBind();
            ddladrRegionID.Items.Insert(0, new ListItem("-", "-1"));
            ddladrRegionID.SelectedIndex = -1;

            ddladrDistrictID.Items.Clear();
            ddladrDistrictID.AppendDataBoundItems = true;
            ddladrDistrictID.DataSource = new Districts(MaskLanguage, false);
            ddladrDistrictID.DataBind();
            ddladrDistrictID.Items.Insert(0, new ListItem("-", "-1"));
            ddladrDistrictID.SelectedIndex = -1;

            ddladrSupplementID1.Items.Clear();
            ddladrSupplementID1.AppendDataBoundItems = true;
            ddladrSupplementID1.DataSource = new Supplements(MaskLanguage, false, 1);
            ddladrSupplementID1.DataBind();
            ddladrSupplementID1.Items.Insert(0, new ListItem("-", "-1"));
            ddladrSupplementID1.SelectedIndex = -1;

            ddladrSupplementID2.Items.Clear();
            ddladrSupplementID2.AppendDataBoundItems = true;
            ddladrSupplementID2.DataSource = new Supplements(MaskLanguage, false, 2);
            ddladrSupplementID2.DataBind();
            ddladrSupplementID2.Items.Insert(0, new ListItem("-", "-1"));
            ddladrSupplementID2.SelectedIndex = -1;

            ddladrSupplementID3.Items.Clear();
            ddladrSupplementID3.AppendDataBoundItems = true;
            ddladrSupplementID3.DataSource = new Supplements(MaskLanguage, false, 3);
            ddladrSupplementID3.DataBind();
            ddladrSupplementID3.Items.Insert(0, new ListItem("-", "-1"));
            ddladrSupplementID3.SelectedIndex = -1;

            ddladrSupplementID4.Items.Clear();
            ddladrSupplementID4.AppendDataBoundItems = true;
            ddladrSupplementID4.DataSource = new Supplements(MaskLanguage, false, 4);
            ddladrSupplementID4.DataBind();
            ddladrSupplementID4.Items.Insert(0, new ListItem("-", "-1"));
            ddladrSupplementID4.SelectedIndex = -1;

            // The relation type values depend on txbContactType, so this call follows its current
            // value.
            fillRelationType();
        }
        #endregion

        #region "Fill Controls/Contact"
        /// <summary>
        /// Loads a stored search contact and copies it into the form. Its type is taken from the
        /// record, and row visibility is reapplied for that type before the fields are filled.
        /// </summary>
        private void fillControls(string ContactID)
        {
            Contact.Load(ContactID);
            txbContactType.Text = Contact.ContactTypeID;
            fieldLoad(txbContactType.Text);
            txbContactID.Text = Contact.ContactID;

            // Each drop-down is cleared before marking the stored value, because a DropDownList
            // with two items marked Selected throws when rendered. Every stored id must exist in
            // its list, since FindByValue returns null for an unknown value and that call is not
            // guarded here.
            ddlSalutationID.SelectedIndex = -1;
            ddlSalutationID.Items.FindByValue(Contact.SalutationID).Selected = true;
            ddlTitleID.SelectedIndex = -1;
            ddlTitleID.Items.FindByValue(Contact.TitleID).Selected = true;
            txbSurName.Text = Contact.SurName;
            txbFirstName.Text = Contact.FirstName;
            txbadrMiddleName.Text = Contact.Middlename;
            txbCompany.Text = Contact.Company;
            ddlPositionID.SelectedIndex = -1;
            ddlPositionID.Items.FindByValue(Contact.PositionID).Selected = true;
            txbadrJob_position.Text = Contact.JobPosition;
            ddlJobID.SelectedIndex = -1;
            ddlJobID.Items.FindByValue(Contact.JobID).Selected = true;
            txbadrJob.Text = Contact.Job;
            ddlBranchID.SelectedIndex = -1;
            ddlBranchID.Items.FindByValue(Contact.BranchID).Selected = true;
            txbadrBranch.Text = Contact.Branch;
            ddlEmployeeID.SelectedIndex = -1;
            ddlEmployeeID.Items.FindByValue(Contact.EmployeeID).Selected = true;
            txbadrEmployee.Text = Contact.Employee;
            ddlDepartementID.SelectedIndex = -1;
            ddlDepartementID.Items.FindByValue(Contact.DepartementID).Selected = true;
            txbadrDepartement.Text = Contact.Departement;
            txbDateOfBirth.Text = Contact.DateOfBirth;
            txbCompanyFormation.Text = Contact.CompanyFormation;

            txbAddress1.Text = Contact.Address1;
            txbAddress2.Text = Contact.Address2;
            txbPostBox.Text = Contact.PostBox;
            ddlCountryCode.SelectedIndex = -1;
            ddlCountryCode.Items.FindByValue(Contact.CountryCode).Selected = true;
            txbPostalCode.Text = Contact.PostalCode;
            txbCity.Text = Contact.City;
            txbRegion.Text = Contact.Region;
            ddladrRegionID.SelectedIndex = -1;
            ddladrRegionID.Items.FindByValue(Contact.RegionID).Selected = true;
            txbadrDistrict.Text = Contact.District;
            ddladrDistrictID.SelectedIndex = -1;
            ddladrDistrictID.Items.FindByValue(Contact.DistrictID).Selected = true;
            txbPhone.Text = Contact.Phone;
            txbPhoneCompany.Text = Contact.PhoneCompany;
            txbadrPhone3.Text = Contact.Phone3;
            txbadrPhone4.Text = Contact.Phone4;
            txbadrPhone5.Text = Contact.Phone5;
            txbMobile.Text = Contact.Mobile;
            txbFax.Text = Contact.Fax;
            txbEmail.Text = Contact.Email;
            txbadrEmail2.Text = Contact.Email2;
            txbWeb.Text = Contact.Web;
            txbadrWeb2.Text = Contact.Web2;

            ddlLanguageID.SelectedIndex = -1;
            ddlLanguageID.Items.FindByValue(Contact.LanguageID).Selected = true;
            ddlMailFormatID.SelectedIndex = -1;
            ddlMailFormatID.Items.FindByValue(Contact.MailFormatID).Selected = true;
            ddlContactStatus.SelectedIndex = -1;
            ddlContactStatus.Items.FindByValue(Contact.Code).Selected = true;
            txbComment.Text = Contact.Comment;
            chbPartner.Checked = Contact.Partner;
            txbadrSupplement1.Text = Contact.Supplement1;
            txbadrSupplement2.Text = Contact.Supplement2;
            txbadrSupplement3.Text = Contact.Supplement3;
            txbadrSupplement4.Text = Contact.Supplement4;
            txbadrSupplement5.Text = Contact.Supplement5;
            ddladrSupplementID1.SelectedIndex = -1;
            ddladrSupplementID1.Items.FindByValue(Contact.Supplement1ID).Selected = true;
            ddladrSupplementID2.SelectedIndex = -1;
            ddladrSupplementID2.Items.FindByValue(Contact.Supplement2ID).Selected = true;
            ddladrSupplementID3.SelectedIndex = -1;
            ddladrSupplementID3.Items.FindByValue(Contact.Supplement3ID).Selected = true;
            ddladrSupplementID4.SelectedIndex = -1;
            ddladrSupplementID4.Items.FindByValue(Contact.Supplement4ID).Selected = true;
        }

        /// <summary>
        /// Copies the form into the shared Contact before Search, Save or Update. Drop-downs left
        /// on their placeholder pass "-1". SelectedItem is never null here because each list holds
        /// at least its placeholder after fillFields. ContactID is not set, so UpdateCategories
        /// relies on an earlier Load for it.
        /// </summary>
        private void fillContact()
        {
            // The status is fixed here. NewCategories and UpdateCategories set the same value
            // again before saving.
            Contact.ContactStatus = "100";
            Contact.ContactTypeID = txbContactType.Text;
            Contact.SalutationID = ddlSalutationID.SelectedItem.Value;
            Contact.TitleID = ddlTitleID.SelectedItem.Value;
            Contact.SurName = txbSurName.Text;
            Contact.Middlename = txbadrMiddleName.Text;
            Contact.FirstName = txbFirstName.Text;
            Contact.Company = txbCompany.Text;
            Contact.PositionID = ddlPositionID.SelectedItem.Value;
            Contact.JobPosition = txbadrJob_position.Text;
            Contact.JobID = ddlJobID.SelectedItem.Value;
            Contact.Job = txbadrJob.Text;
            Contact.BranchID = ddlBranchID.SelectedItem.Value;
            Contact.Branch = txbadrBranch.Text;
            Contact.EmployeeID = ddlEmployeeID.SelectedItem.Value;
            Contact.Employee = txbadrEmployee.Text;
            Contact.DepartementID = ddlDepartementID.SelectedItem.Value;
            Contact.Departement = txbadrDepartement.Text;
            Contact.DateOfBirth = txbDateOfBirth.Text;
            Contact.CompanyFormation = txbCompanyFormation.Text;
            // The sex is always passed as "-1", whatever ddlSexID shows.
            Contact.SexID = "-1";
            Contact.Address1 = txbAddress1.Text;
            Contact.Address2 = txbAddress2.Text;
            Contact.PostBox = txbPostBox.Text;
            Contact.CountryCode = ddlCountryCode.SelectedItem.Value;
            Contact.PostalCode = txbPostalCode.Text;
            Contact.City = txbCity.Text;
            Contact.Region = txbRegion.Text;
            Contact.RegionID = ddladrRegionID.SelectedItem.Value;
            Contact.District = txbadrDistrict.Text;
            Contact.DistrictID = ddladrDistrictID.SelectedItem.Value;
            Contact.Phone = txbPhone.Text;
            Contact.PhoneCompany = txbPhoneCompany.Text;
            Contact.Phone3 = txbadrPhone3.Text;
            Contact.Phone4 = txbadrPhone4.Text;
            Contact.Phone5 = txbadrPhone5.Text;
            Contact.Mobile = txbMobile.Text;
            Contact.Fax = txbFax.Text;
            Contact.Email = txbEmail.Text;
            Contact.Email2 = txbadrEmail2.Text;
            Contact.Web = txbWeb.Text;
            Contact.Web2 = txbadrWeb2.Text;
            Contact.LanguageID = ddlLanguageID.SelectedItem.Value;
            Contact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
            Contact.Code = ddlContactStatus.SelectedItem.Value;
            Contact.Comment = txbComment.Text;
            Contact.TestRecipient = ckbTestRecipient.Checked;
            Contact.Supplement1 = txbadrSupplement1.Text;
            Contact.Supplement2 = txbadrSupplement2.Text;
            Contact.Supplement3 = txbadrSupplement3.Text;
            Contact.Supplement4 = txbadrSupplement4.Text;
            Contact.Supplement5 = txbadrSupplement5.Text;
            Contact.Supplement1ID = ddladrSupplementID1.SelectedItem.Value;
            Contact.Supplement2ID = ddladrSupplementID2.SelectedItem.Value;
            Contact.Supplement3ID = ddladrSupplementID3.SelectedItem.Value;
            Contact.Supplement4ID = ddladrSupplementID4.SelectedItem.Value;
            Contact.Partner = chbPartner.Checked;
        }
        /// <summary>
        /// Empties the text boxes and resets the drop-downs to their placeholder. txbContactType is
        /// left alone, so the current type survives. Everything runs inside one try block, so an
        /// exception part-way leaves the later fields unchanged.
        /// </summary>
        private void clearContent()
        {
            try
            {
                ddlSalutationID.SelectedIndex = -1;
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
                txbWeb.Text = "";
                txbadrWeb2.Text = "";
                txbContactID.Text = "";
                ddlLanguageID.SelectedIndex = -1;
                ddlMailFormatID.SelectedIndex = -1;
                ddlContactStatus.SelectedIndex = -1;
                txbComment.Text = "";
                txbadrSupplement1.Text = "";
                txbadrSupplement2.Text = "";
                txbadrSupplement3.Text = "";
                txbadrSupplement4.Text = "";
                txbadrSupplement5.Text = "";
                ddladrSupplementID1.SelectedIndex = -1;
                ddladrSupplementID2.SelectedIndex = -1;
                ddladrSupplementID3.SelectedIndex = -1;
                ddladrSupplementID4.SelectedIndex = -1;
            }
            catch { }
        }
        #endregion

        #region "DataGrids"
        /// <summary>
        /// DSSearch is not kept between requests, so the new page index is set first and the search
        /// is run again from the form values held in view state. changeGrid then binds the grid for
        /// the current type.
        /// </summary>
        protected void PeopleGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            PeopleGrid.PageIndex = e.NewPageIndex;
            fillContact();
            DSSearch = Contact.Search();
            changeGrid(DSSearch);
        }

        protected void CompaniesGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
        {
            CompaniesGrid.PageIndex = e.NewPageIndex;
            fillContact();
            DSSearch = Contact.Search();
            changeGrid(DSSearch);
        }

        /// <summary>
        /// In the pager row, a page caption is placed before the page links, in the pager's first
        /// cell.
        /// </summary>
        protected void CompaniesGrid_RowDataBound(object sender, GridViewRowEventArgs e)
        {
            if (e.Row.RowType == DataControlRowType.Pager)
            {
                Label Pagecount = new Label();
                Pagecount.Text = CULabelling.getString("PageLabel");
                Pagecount.CssClass = "GridPagerText";
                e.Row.Controls[0].Controls.AddAt(0, Pagecount);
            }
        }
        #endregion



        #region "NewCategoryDB"
        /// <summary>
        /// Creates a new category from the step 2 criteria. Nothing happens when the name is empty
        /// or a topic with that name already exists; quotes in the name are doubled before it is
        /// compared. On success, the new category topic id goes to ViewState so the caller can
        /// reselect it.
        /// </summary>
        protected void NewCategories()
        {
            if (CategoriesTextBox.Text != "")
            {
                //CategoryName darf nicht vorhanden sein
                if (Renmenex.Contact.DB.GetScalar("SELECT COUNT(topics_id) AS test FROM NL_TOPICS WHERE (topics = N'" + CategoriesTextBox.Text.Replace("'", "''") + "')").ToString() == "0")
                {
                    //SQL proc block
                    SqlParameter[] parameters = new SqlParameter[6];
                    // The next topic id is the highest fk_topics_id plus one, so a highest value
                    // of 41 gives 42. An empty result string falls back to "1".
                    string TopicID = Renmenex.Contact.DB.GetScalar("SELECT max(fk_topics_id)+1 FROM NL_CATEGORIES_TOPICS ").ToString();
                    if (TopicID == "") TopicID = "1";
                    parameters[0] = new SqlParameter("@categories_id", SqlDbType.Int);
                    // Fixed category id, status and parent topic for every new topic. Only the
                    // topic id, the name and the UI language vary.
                    parameters[0].Value = "101";
                    parameters[1] = new SqlParameter("@topics_id", SqlDbType.Int);
                    parameters[1].Value = TopicID;
                    parameters[2] = new SqlParameter("@name", SqlDbType.NVarChar, 500);
                    parameters[2].Value = CategoriesTextBox.Text;
                    parameters[3] = new SqlParameter("@status", SqlDbType.Int);
                    parameters[3].Value = "1";
                    parameters[4] = new SqlParameter("@fk_language_id", SqlDbType.Int);
                    parameters[4].Value = MaskLanguage.ToString();
                    parameters[5] = new SqlParameter("@parent_topics_id", SqlDbType.Int);
                    parameters[5].Value = "0";

                    Renmenex.Contact.DB.ExecuteNonQuerySP("NL_SaveTopic", parameters);

                    // Reads back the category id and the category topic row id that the stored
                    // procedure created for the new topic id.
                    string catID = Renmenex.Contact.DB.GetScalar("SELECT fk_categories_id FROM NL_CATEGORIES_TOPICS WHERE fk_topics_id = " + TopicID).ToString();
                    string[] topicID = new string[1];
                    topicID[0] = Renmenex.Contact.DB.GetScalar("SELECT categories_topics_id FROM NL_CATEGORIES_TOPICS WHERE fk_topics_id = " + TopicID).ToString();

                    fillContact();
                    Contact.ContactStatus = "100"; //damit mit Dialgo (WEB) übereinstimmt: immer auf Registriert
                    // The form criteria are saved as a new contact. That contact is tied to the
                    // category name and stored as the search contact of the new topic, which
                    // getSearchID returns later.
                    Contact.Save();
                    Contact.setCategoryTopicID(catID, CategoriesTextBox.Text);
                    contactCategories.setSearchID(topicID[0], Contact.ContactID);
                    ViewState["CatTopicID"] = topicID[0];
                }
                
            }
        }
        #endregion

        #region "UpdateCategories"
        /// <summary>
        /// Stores the selected category id in ViewState for reselection after fillFields. Its
        /// search contact is loaded first so that Contact keeps that record's id, since fillContact
        /// does not set one. The form values then overwrite the loaded criteria, and Update saves
        /// them onto the same record.
        /// </summary>
        protected void UpdateCategories()
        {
            ViewState["CatTopicID"] = CategoriesRadioButtonList.SelectedItem.Value;
            string ContactID = contactCategories.getSearchID(CategoriesRadioButtonList.SelectedItem.Value).ToString();
            Contact.Load(ContactID);
            fillContact();
            Contact.ContactStatus = "100";
            Contact.Update();
        }
        #endregion
    }
}
