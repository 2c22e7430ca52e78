/*
 * Renders a survey-linked contact registration form and, on save, creates or updates a contact
 * record, stores its category choices and sends the registration and info e-mails. Page_Load reads
 * the language, the posted category selections and the survey's form ID. It then uses that form ID
 * to label, show, require and hide field rows, whose controls it finds by composed IDs such as
 * "row"+name and "rfv"+name. On the first request it also binds the selection lists and, when the
 * query string yields a permitted contact ID, prefills the inputs from that contact. butSave_Click
 * validates, copies the inputs into the shared contact field through setContact, chooses a status
 * from the stored contact's state and the form's opt-in mode, and calls BuildEmail, which reads
 * that same contact field and the shared CULabelling object. CatTopicID and languageCheckedList,
 * filled by GetCheckedValue during Page_Load, carry the category choices to PublicCategories for
 * display and saving.
 */
using System;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Contact.UI.Controls;
using System.Data;
using System.Collections.Generic;

namespace Renmenex.PublicForms.UI
{
/// <summary>
/// Container, used throughout for the language code and the save button caption, is not declared in
/// this class and so comes from the CUControl base.
/// </summary>
public class surveycontact : Renmenex.ContentUpdate.CUControl
{
    #region Members
    /// <summary>
    /// The contact that butSave_Click works on. Page_Load creates an empty one on every request.
    /// setContact, BuildEmail and the hidden ContactID field all read this one field, and
    /// butSave_Click may replace it with a fresh instance before mail is built.
    /// </summary>
    protected Renmenex.Contact.Contact contact;
    protected Renmenex.ContentUpdate.Survey Survey;
    protected Renmenex.Contact.Formfield Formfield;
    protected Renmenex.ContentUpdate.Language CULanguage;
    protected Renmenex.ContentUpdate.Languages CULanguages;
    /// <summary>
    /// Text record loaded by name through LoadByName and reused: Labelling loads two records into
    /// it, then each BuildEmail call loads another, so its Fields reflect whichever name was loaded
    /// last.
    /// </summary>
    protected Renmenex.ContentUpdate.Field CULabelling;
    /// <summary>
    /// Field labels in the active language, looked up by form field name; Page_Load creates it only
    /// after MaskLanguage is known.
    /// </summary>
    protected Renmenex.Contact.Labelling DBLabelling;
    protected Renmenex.Contact.Categories Categories;
    /// <summary>
    /// Results of the Formfield queries for the current form. In table 0 each row has a formfield
    /// name, plus a visible or obligatory flag for the first two sets.
    /// </summary>
    protected DataSet DSVisibleFields;
    protected DataSet DSObligatoryFields;
    protected DataSet DSHiddenFields;
    /// <summary>
    /// Numeric language ID derived from the container's language code; it selects labels, list
    /// contents and the default LanguageID item in setHiddenFields.
    /// </summary>
    protected int MaskLanguage;
    /// <summary>
    /// Form ID read from the survey's FormID property. It keys field visibility, required fields,
    /// hidden fields, the opt-in mode and the info-mail record name; for example 7 gives
    /// user_info_mail_7.
    /// </summary>
    protected int VisibleForm;
    /// <summary>
    /// Comma-delimited category IDs from the posted CatTopicID value; GetCheckedValue makes it
    /// start and end with a comma and adds or removes IDs.
    /// </summary>
    protected string CatTopicID;
    /// <summary>
    /// Posted list of bracketed category names such as "[12_a][15_b]", parsed by GetCheckedValue.
    /// </summary>
    protected string LangFormName;
    #endregion

    #region Controls
    protected Renmenex.ContentUpdate.CUField CUField1;
    protected HtmlGenericControl ContentPart;
    protected ValidationSummary ValidationSummary1;
    protected Label EmailLabel;
    protected Literal lblEmail;
    protected RequiredFieldValidator rfvEmail;
    protected RegularExpressionValidator revEmail;
    protected TextBox txbEmail;
    /// <summary>
    /// Each form field follows one naming pattern: a row container "row"+name, a Literal
    /// "lbl"+name, a validator "rfv" or "rva"+name and an input "txb" or "ddl"+name.
    /// setVisibleFields and setObligatoryFields find controls only by these composed IDs and
    /// swallow lookup failures, so renaming a control makes its setting silently stop applying.
    /// </summary>
    protected HtmlGenericControl rowMailFormatID;
    protected Label MailFormatIDLabel;
    protected Literal lblMailFormatID;
    protected RangeValidator rvaMailFormatID;
    protected DropDownList ddlMailFormatID;
    protected HtmlGenericControl rowSalutationID;
    protected Literal lblSalutationID;
    protected RequiredFieldValidator rfvSalutationID;
    protected RadioButtonList ddlSalutationID;
    protected HtmlGenericControl rowTitleID;
    protected Label TitleIDLabel;
    protected Literal lblTitleID;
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
    protected RequiredFieldValidator rfvMiddleName;
    protected TextBox txbMiddleName;
    protected HtmlGenericControl rowCompany;
    protected Label CompanyLabel;
    protected Literal lblCompany;
    protected RequiredFieldValidator rfvCompany;
    protected TextBox txbCompany;
    protected HtmlGenericControl rowPositionID;
    protected Label PositionIDLabel;
    protected Literal lblPositionID;
    protected RangeValidator rvaPositionID;
    protected DropDownList ddlPositionID;
    protected HtmlGenericControl rowadrJob_position;
    protected Label PositionLabel;
    protected Literal lbladrJob_position;
    protected RequiredFieldValidator rvaPosition;
    protected TextBox txbPosition;
    protected HtmlGenericControl rowJobID;
    protected Label JobIDLabel;
    protected Literal lblJobID;
    protected RangeValidator rvaJobID;
    protected DropDownList ddlJobID;
    protected HtmlGenericControl rowadrJob;
    protected Label JobLabel;
    protected Literal lbladrJob;
    protected RequiredFieldValidator rfvJob;
    protected TextBox txbJob;
    protected HtmlGenericControl rowBranchID;
    protected Label BranchIDLabel;
    protected Literal lblBranchID;
    protected RangeValidator rvaBranchID;
    protected DropDownList ddlBranchID;
    protected HtmlGenericControl rowadrBranch;
    protected Label BranchLabel;
    protected Literal lbladrBranch;
    protected RequiredFieldValidator rfvBranch;
    protected TextBox txbBranch;
    protected HtmlGenericControl rowEmployeeID;
    protected Label EmployeeIDLabel;
    protected Literal lblEmployeeID;
    protected RangeValidator rvaEmployeeID;
    protected DropDownList ddlEmployeeID;
    protected HtmlGenericControl rowadrEmployee;
    protected Label EmployeeLabel;
    protected Literal lbladrEmployee;
    protected RequiredFieldValidator rfvEmployee;
    protected TextBox txbEmployee;
    protected HtmlGenericControl rowDepartementID;
    protected Label DepartementIDLabel;
    protected Literal lblDepartementID;
    protected RangeValidator rvaDepartementID;
    protected DropDownList ddlDepartementID;
    protected HtmlGenericControl rowadrDepartement;
    protected Label DepartementLabel;
    protected Literal lbladrDepartement;
    protected RequiredFieldValidator rfvDepartement;
    protected TextBox txbDepartement;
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
    protected RangeValidator rvaSexID;
    protected DropDownList ddlSexID;
    protected HtmlGenericControl rowMaritalStatusID;
    protected Label MaritalStatusLabel;
    protected Literal lblMaritalStatusID;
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
    protected RangeValidator rvaCountryCode;
    protected DropDownList ddlCountryCode;
    /// <summary>
    /// This row holds two inputs, postal code and city, which is why setObligatoryFields gives City
    /// and PostalCode narrower CSS classes than other required text boxes.
    /// </summary>
    protected HtmlGenericControl rowPostalCode;
    protected Label PostalCodeLabel;
    protected Literal lblPostalCode;
    protected Literal lblCity;
    protected RequiredFieldValidator rfvPostalCode;
    protected RequiredFieldValidator rfvCity;
    protected TextBox txbPostalCode;
    protected TextBox txbCity;
    protected HtmlGenericControl rowRegion;
    protected Label RegionLabel;
    protected Literal lblRegion;
    protected RequiredFieldValidator rfvRegion;
    protected TextBox txbRegion;
    protected HtmlGenericControl rowadrRegionID;
    protected Label RetionIDLabel;
    protected Literal lbladrRegionID;
    protected RangeValidator rfvRegionID;
    protected DropDownList ddlRegion;
    protected HtmlGenericControl rowadrDistrict;
    protected Label DistrictLabel;
    protected Literal lbladrDistrict;
    protected RequiredFieldValidator rfvDistrict;
    protected TextBox txbDistrict;
    protected HtmlGenericControl rowadrDistrictID;
    protected Label DisctrictIDLabel;
    protected Literal lbladrDistrictID;
    protected RangeValidator rvaDistrictID;
    protected DropDownList ddlDistrict;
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
    protected RequiredFieldValidator rfvPhone3;
    protected TextBox txbPhone3;
    protected HtmlGenericControl rowadrPhone4;
    protected Label Phone4Label;
    protected Literal lbladrPhone4;
    protected RequiredFieldValidator rfvPhone4;
    protected TextBox txbPhone4;
    protected HtmlGenericControl rowadrPhone5;
    protected Label Phone5Label;
    protected Literal lbladrPhone5;
    protected RequiredFieldValidator rfvPhone5;
    protected TextBox txbPhone5;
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
    protected RequiredFieldValidator rfvEmail2;
    protected TextBox txbEmail2;
    protected HtmlGenericControl rowWeb;
    protected Label WebLabel;
    protected Literal lblWeb;
    protected RequiredFieldValidator rfvWeb;
    protected TextBox txbWeb;
    protected HtmlGenericControl rowadrWeb2;
    protected Label Web2Label;
    protected Literal lbladrWeb2;
    protected RequiredFieldValidator rfvWeb2;
    protected TextBox txbWeb2;
    protected HtmlGenericControl rowPassword;
    protected Label PasswordLabel;
    protected Literal lblPassword;
    protected RequiredFieldValidator rfvPassword;
    protected TextBox txbPassword;
    protected HtmlGenericControl rowLanguageID;
    protected Label LanguageIDLabel;
    protected Literal lblLanguageID;
    protected RangeValidator rvaLanguageID;
    protected DropDownList ddlLanguageID;
    protected HtmlGenericControl rowadrSupplement1;
    protected Label Supplement1Label;
    protected Literal lbladrSupplement1;
    protected RequiredFieldValidator rfvSupplement1;
    protected TextBox txbSupplement1;
    protected HtmlGenericControl rowadrSupplement2;
    protected Label Supplement2Label;
    protected Literal lbladrSupplement2;
    protected RequiredFieldValidator rfvSupplement2;
    protected TextBox txbSupplement2;
    protected HtmlGenericControl rowadrSupplement3;
    protected Label Supplement3Label;
    protected Literal lbladrSupplement3;
    protected RequiredFieldValidator rfvSupplement3;
    protected TextBox txbSupplement3;
    protected HtmlGenericControl rowadrSupplement4;
    protected Label Supplement4Label;
    protected Literal lbladrSupplement4;
    protected RequiredFieldValidator rfvSupplement4;
    protected TextBox txbSupplement4;
    protected HtmlGenericControl rowadrSupplement5;
    protected Label Supplement5Label;
    protected Literal lbladrSupplement5;
    protected RequiredFieldValidator rfvSupplement5;
    protected TextBox txbSupplement5;
    protected HtmlGenericControl rowadrSupplementID1;
    protected Label SupplementID1Label;
    protected Literal lbladrSupplementID1;
    protected RangeValidator rvaSupplementID1;
    protected DropDownList ddlSupplement1;
    protected HtmlGenericControl rowadrSupplementID2;
    protected Label SupplementID2Label;
    protected Literal lbladrSupplementID2;
    protected RangeValidator rvaSupplementID2;
    protected DropDownList ddlSupplement2;
    protected HtmlGenericControl rowadrSupplementID3;
    protected Label SupplementID3Label;
    protected Literal lbladrSupplementID3;
    protected RangeValidator rvaSupplementID3;
    protected DropDownList ddlSupplement3;
    protected HtmlGenericControl rowadrSupplementID4;
    protected Label SupplementID4Label;
    protected Literal lbladrSupplementID4;
    protected RangeValidator rvaSupplementID4;
    protected DropDownList ddlSupplement4;
    protected HtmlGenericControl rowComment;
    protected Label CommentLabel;
    protected Literal lblComment;
    /// <summary>
    /// Second container for the comment field; setVisibleFields shows or hides it together with
    /// rowComment through the "addrow" prefix.
    /// </summary>
    protected HtmlGenericControl addrowComment;
    protected TextBox txbComment;
    protected Renmenex.ContentUpdate.CUField CUField3;
    /// <summary>
    /// Receives the category markup from PublicCategories.getCategories on every load, visible or
    /// postback.
    /// </summary>
    protected Literal CategoriesLiteral;
    /// <summary>
    /// Caption comes from the container field "SaveButton"; the first request also attaches the
    /// client handler NextContainer('1') to its click.
    /// </summary>
    protected Button SaveButton;
    #endregion

    #region Additional Calls
        /// Renmenex Query class
        /// 
        private Query Query = new Query();  
          
        /// Renmenex Address class
        /// 
        private Address Address = new Address();

        /// Renmenex Utility class
        /// 
        private Utility Utility = new Utility();

        /// Renmenex UtilityCheck class
        /// 
        private UtilityCheck UtilityCheck = new UtilityCheck();
       
        /// Renmenex SendMessage class
        /// 
        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();

        /// Renmenex PublicCategories class
        /// 
        private PublicCategories PublicCategories = new PublicCategories();

        /// Checked values per category
        /// 
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();
    #endregion

    #region Page_Load

    /// <summary />
    /// Handles the Load event of the Page control.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e)
    {
        // These objects are created on every request, even when the control is not visible, so
        // later handlers never find them null.
        contact = new Renmenex.Contact.Contact();
        Survey = new Renmenex.ContentUpdate.Survey();
        CULanguage = new Renmenex.ContentUpdate.Language();
        CULanguages = new Renmenex.ContentUpdate.Languages();
        CULabelling = new Renmenex.ContentUpdate.Field();
        Formfield = new Renmenex.Contact.Formfield();
        Categories = new Renmenex.Contact.Categories();
        // A hidden control skips all loading, labelling and list binding.
        if (this.Visible)
        {
            MaskLanguage = 0;
            // The language must be set first, because DBLabelling, CULabelling and InitLists all
            // depend on MaskLanguage.
            MaskLanguage = Convert.ToInt32(CULanguage.GetActiveLanguage(Container.LanguageCode.ToString()));
            CatTopicID = Utility.GetFormRequest("CatTopicID", "");
            LangFormName = Utility.GetFormRequest("LangFormName", "");
            // GetCheckedValue must run before the dictionary is handed to PublicCategories and
            // before CatTopicID is used, since it rewrites both from the posted category fields.
            this.GetCheckedValue();
            // PublicCategories receives the same dictionary instance, not a copy, so getCategories
            // and saveCategories see the posted choices.
            PublicCategories.LanguageCheckedList = languageCheckedList;
            VisibleForm = 4;
            // The survey ID comes from query string "si"; its FormID then replaces VisibleForm and
            // drives every per-form lookup below.
            Survey.Load(Convert.ToInt32(Utility.GetQueryString("si", "")));
            // Load Formular-Visibility
            VisibleForm = Convert.ToInt32(Survey.Properties["FormID"].Value);

            // Show Categories from Topic
            CategoriesLiteral.Text = PublicCategories.getCategories(VisibleForm.ToString(), Container);

            // DBLabelling and CULabelling are bound to MaskLanguage here, and Labelling,
            // setVisible and setObligatoryFields read them afterwards.
            DBLabelling = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
            CULabelling.LanguageCode = Convert.ToInt32(MaskLanguage);
            Labelling();

            // Visibility and label texts are applied on every request, first load and postback
            // alike.
            setVisible(VisibleForm);
            // Validator setup, list binding, prefilling and the button caption happen only on the
            // first request; on postbacks the controls keep these through view state.
            if (!Page.IsPostBack)
            {
                // Required-field setup runs before InitLists and before prefilling, but it touches
                // only validators and CSS classes, not list items.
                setObligatoryFields(VisibleForm);
                // Lists are bound before loadFromContact, so assigning SelectedValue finds the
                // stored IDs among the items.
                InitLists();
                try
                {
                    int contactId = -1;
                    // CheckContactPermission gets the query values "ci" and "co" and returns a
                    // string. Only a result that parses as an integer loads a contact for
                    // prefilling; any exception in this block is swallowed, leaving the form empty
                    // or only partly filled.
                    string strId = UtilityCheck.CheckContactPermission(Utility.GetQueryString("ci", "0"), Utility.GetQueryString("co", ""), false);

                    if(int.TryParse(strId, out contactId))
                    {
                        Renmenex.Contact.Contact UpdCont= new Renmenex.Contact.Contact(strId);
                        loadFromContact(UpdCont);
                    }
                }
                catch { }
                // The caption is passed through EditorReplaceUmlaut with true before it is shown.
                SaveButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(Container.Fields["SaveButton"].Value, true);
                SaveButton.Attributes.Add("onclick", "NextContainer('1');");
            }
            // Runs after setVisible on every request, so its hiding of the LanguageID and
            // MailFormatID rows overrides whatever setVisible set for them; it also needs list
            // items, which InitLists or view state supply.
            setHiddenFields(VisibleForm);
        }
    }
    #endregion

    #region Labelling
    /// <summary />
    /// Labelling
    /// </summary>
    private void Labelling()
    {
        // The "user_reg_A_1" record supplies the heading of the validation summary.
        CULabelling.LoadByName("user_reg_A_1");
        ValidationSummary1.HeaderText = CULabelling.Fields["HeaderText"].Value;

        // The e-mail format message is built from the Email label with any "*" removed, a space,
        // and the "Korrekt" field of "Message_Labelling".
        CULabelling.LoadByName("Message_Labelling");
        revEmail.Enabled = true;
        revEmail.ErrorMessage = DBLabelling.GetString("Email").Replace("*", "") + " " + CULabelling.Fields["Korrekt"].Value;
    }
    #endregion

    #region setVisible
    /// <summary />
    /// setVisible
    /// </summary>
    private void setVisible(int Form)
    {
        // Alle fuer diese Unit sichtbaren Felder
        DSVisibleFields = Formfield.VisibleFields(Form);
        // Each row names a form field and whether it is visible for this form; fields absent from
        // the result keep their markup default.
        for (int i = 0; i <= DSVisibleFields.Tables[0].Rows.Count - 1; i++)
        {
            setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
        }


    }
    #endregion

    #region setVisibleFields
    /// <summary />
    /// setVisibleFields
    /// </summary>
    private void setVisibleFields(string row, bool visible)
    {
        // The label text is set even for hidden rows; a missing Literal, or a control of another
        // type, raises an exception that is ignored.
        try
        {
            ((Literal)FindControl("lbl" + row)).Text = DBLabelling.GetString(row);
        }
        catch
        {
        }
        try
        {
            // The row is updated first; most fields have no "addrow" control, so the next lookup
            // returns null and the resulting exception ends the try after the row has already been
            // set.
            FindControl("row" + row).Visible = visible;
            FindControl("addrow" + row).Visible = visible;
        }
        catch
        {
        }
    }
    #endregion

    #region setObligatoryFields
    /// <summary />
    /// setObligatoryFields
    /// </summary>
    private void setObligatoryFields(int formular)
    {
        // Alle obligatorischen Felder dieser Unit
        DSObligatoryFields = Formfield.ObligatoryFields(formular);
        // Each row names a field and says whether it is obligatory for this form.
        for (int i = 0; i <= DSObligatoryFields.Tables[0].Rows.Count - 1; i++)
        {
            string formfield = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();
            // The column is cast directly to bool, so the query must return a boolean value there.
            bool obligatory = (bool)DSObligatoryFields.Tables[0].Rows[i]["obligatory"];

            if (obligatory)
            {
                // This block serves text fields: it enables the "rfv" validator, takes its message
                // from the field label with "*" removed, and marks the "txb" box with a validation
                // CSS class. For a list field the "rfv" lookup returns null and the exception
                // skips straight to the catch.
                try
                {
                    ((RequiredFieldValidator)FindControl("rfv" + formfield)).Enabled = true;
                    ((RequiredFieldValidator)FindControl("rfv" + formfield)).ErrorMessage = DBLabelling.GetString(formfield).Replace("*", "");
                    // City and PostalCode share one row, so each gets its own narrower class
                    // instead of "validation".
                    if (formfield=="City")
                    {
                        ((TextBox)FindControl("txb" + formfield)).CssClass = "MiddleValidation";
                    }
                    else if (formfield == "PostalCode")
                    {
                        ((TextBox)FindControl("txb" + formfield)).CssClass = "SmallValidation";
                    }
                    else
                    {
                        ((TextBox)FindControl("txb" + formfield)).CssClass = "validation";
                    }
                }
                catch
                {
                }
                // This block serves list fields through their "rva" range validator and "ddl"
                // list; for a text field the lookup returns null and the exception is ignored.
                try
                {
                    ((RangeValidator)FindControl("rva" + formfield)).Enabled = true;
                    ((RangeValidator)FindControl("rva" + formfield)).ErrorMessage = DBLabelling.GetString(formfield).Replace("*", "");
                    ((DropDownList)FindControl("ddl" + formfield)).CssClass = "validation";
                }
                catch
                {
                }
            }
            else
            {
                // Non-obligatory fields have both validator kinds disabled; whichever kind the
                // field lacks fails lookup and is skipped.
                try
                {
                    ((RequiredFieldValidator)FindControl("rfv" + formfield)).Enabled = false;
                }
                catch
                {
                }
                try
                {
                    ((RangeValidator)FindControl("rva" + formfield)).Enabled = false;
                }
                catch
                {
                }
            }
        }

        // The salutation message is set for every form, whether or not its validator was enabled
        // above.
        rfvSalutationID.ErrorMessage = DBLabelling.GetString("SalutationID").Replace("*", "");
    }
    #endregion

    #region setHiddenFields
    /// <summary />
    /// setHiddenFields
    /// </summary>
    private void setHiddenFields(int formular)
    {
        // Alle fuer diese Unit nicht sichtbaren Felder
        DSHiddenFields = Formfield.HiddenFields(formular);
        // Only LanguageID and MailFormatID get special handling here; other hidden field names are
        // passed over.
        for (int i = 0; i <= DSHiddenFields.Tables[0].Rows.Count - 1; i++)
        {
            string formfield = DSHiddenFields.Tables[0].Rows[i]["formfield"].ToString();

            //Hardcoded Defaults (LanguageID, MailFormatID)
            if (formfield == "LanguageID")
            {
                // Clearing the selection first keeps a single selected item. The list must contain
                // an item whose value equals MaskLanguage, otherwise FindByValue returns null and
                // the next line throws.
                ddlLanguageID.SelectedIndex = -1;
                ddlLanguageID.Items.FindByValue(MaskLanguage.ToString()).Selected = true;
                this.FindControl("rowLanguageID").Visible = false;
            }

            if (formfield == "MailFormatID")
            {
                ddlMailFormatID.SelectedIndex = -1;
                // Hidden mail-format fields default to the item with value "1", which must be
                // present in the list.
                ddlMailFormatID.Items.FindByValue("1").Selected = true;
                this.FindControl("rowMailFormatID").Visible = false;
            }
        }
    }
    #endregion


    #region butSave_Click
    /// <summary />
    /// Handles the Click event of the butSave control.
    /// </summary>
    protected void butSave_Click(object sender, EventArgs e)
    {
          // Don't do anything if the custom validators or REs fail
        bool valid = false;

       // Validation runs inside try so that any exception it throws leaves valid false and nothing
       // is saved or sent.
       try
       {
            Page.Validate();
            valid = Page.IsValid;
       }
       catch
       {
       }

        // After the status handling, info mail user_info_mail_<form ID> is always sent twice, once
        // to the contact and once to the AdditionalToEmail address, and the final contact ID is
        // written into the page's hidden ContactID input, which must exist.
        if (valid)
        {
            //is Contact in Database?
            string ContactID = this.Address.GetContactID(txbEmail.Text);
            // GetContactID answers "0" when no contact matches the entered e-mail; a new contact
            // is then built from the inputs, saved, searched, given its categories and sent
            // user_reg_mail.
            if (ContactID == "0")
            {
                //new Contact
                setContact();
                // Search follows Save so that contact.ContactID is available to saveCategories and
                // to the hidden field.
                contact.Save();
                contact.Search();

                //Save Categories
                PublicCategories.saveCategories(CatTopicID, contact.ContactID);

                //Message Send user_reg_mail Email to User                
                BuildEmail("user_reg_mail",false);
            }
            else
            { 
                //Contact already exists
                contact.Load(ContactID);

                //(3)Confirmed  
                if (contact.ContactStatus == "3") 
                {
                    // An already confirmed contact (status 3) gets categories saved only when
                    // CheckUserCategoriesOptIn allows it, and it receives no user_reg_mail.
                    if (this.Address.CheckUserCategoriesOptIn(contact.Email, CatTopicID))
                    {
                        this.PublicCategories.saveCategories(CatTopicID, contact.ContactID);
                    }
                }
                else
                {
                    //(9)OptOut for 90 days or more
                    //(10)Hard Bounce
                    if (contact.ContactStatus == "9" && DateTime.Now.Subtract(contact.Status_Change_Date).TotalDays >= 90 || contact.ContactStatus == "10")                
                    {
                        // Save current as dead
                        contact.ContactStatus = "200";
                        // Reached when the status is 9 with at least 90 days since
                        // Status_Change_Date, or when the status is 10; && binds before ||. For
                        // example, status 9 changed 100 days ago lands here, while 30 days ago
                        // goes to the else branch. The old record is kept with status 200.
                        contact.Save();

                        // Create New
                        contact = new Renmenex.Contact.Contact();
                        // The replacement is filled from the form inputs like a new contact; this
                        // branch saves no categories.
                        setContact();
                        contact.Save();
                        contact.Search();
                    }
                    //(0)unconfirmed 
                    //(1)to confirm
                    //(2)Warm OptOut
                    else                
                    {
                        // Any other status, including 9 younger than 90 days, is reset in place:
                        // status 3, or 2 when the form's opt-in mode is "2" or "3". For example,
                        // mode "1" yields 3. Both branches then send user_reg_mail.
                        contact.ContactStatus = "3";
                        if (this.Address.GetOptInMode(VisibleForm) == "2")
                        {
                            contact.ContactStatus = "2";
                        }
                        if (this.Address.GetOptInMode(VisibleForm) == "3")
                        {
                            contact.ContactStatus = "2";
                        }
                        //save Contact
                        contact.Update(true);
                    }

                    //Message Send user_reg_mail Email to User
                    BuildEmail("user_reg_mail",false);
                }
            }
            //Message Send user_info_mail_ $VisibleForm.ToString(); Email to User
            BuildEmail("user_info_mail_" + VisibleForm.ToString(), false);

            //Message Send user_info_mail_ $VisibleForm.ToString(); Email to Recipient
            BuildEmail("user_info_mail_" + VisibleForm.ToString(),true);

            //save possible ContactID in HiddenField
            ((HtmlInputHidden)Page.FindControl("ContactID")).Value=contact.ContactID;

        }
    }

    #endregion

    #region BuildEmail
    /// <summary />
    /// Builds and sends an E-Mail
    /// </summary>
    private void BuildEmail(string LoadLabellingName, bool AdditionalText)
    {
        //Message Send Email to User
        CULabelling.LoadByName(LoadLabellingName);
        
        // The record named by LoadLabellingName supplies sender, alias, subject and body, and it
        // replaces whatever CULabelling held before.
        SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
        SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
        // The recipient is the e-mail of the current contact field, so BuildEmail must run after
        // butSave_Click has set or loaded it.
        SendMessage.Recipient = contact.Email;
        SendMessage.RecipientAlias = "";
        SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;

        string MailText = CULabelling.Fields["Text"].Plaintext;
        // For the recipient copy the address comes from the record's AdditionalToEmail field, and
        // AdditionalText is placed before the normal text.
        if (AdditionalText)
        {
            SendMessage.Recipient = CULabelling.Fields["AdditionalToEmail"].Plaintext;
            MailText = CULabelling.Fields["AdditionalText"].Plaintext + MailText;
        }
        // A base URL for the mail is cut from the request URL.
        string TempURL = Request.Url.ToString();

        int indexToAspx = TempURL.IndexOf(".aspx");

        // Everything from two characters before ".aspx" onward is dropped; for example, if ".aspx"
        // starts at index 20, the first 18 characters are kept. The URL must contain ".aspx".
        TempURL = TempURL.Substring(0, indexToAspx - 2);


        // Address.ReplaceContact builds the body from the contact, the text and the base URL
        // before it is sent.
        SendMessage.Body = Address.ReplaceContact(contact, MailText, TempURL, "");
        SendMessage.Send();
    }
    #endregion

    #region setContact
    /// <summary />
    /// setContact
    /// </summary>
    private void setContact()
    {
        // Each list value is copied only when an item is selected; otherwise the contact keeps its
        // previous value for that field.
        if (ddlSalutationID.SelectedItem != null)
        {
            contact.SalutationID = ddlSalutationID.SelectedItem.Value;
        }
        if (ddlTitleID.SelectedItem != null)
        {
            contact.TitleID = ddlTitleID.SelectedItem.Value;
        }
        contact.SurName = txbSurName.Text;
        contact.FirstName = txbFirstName.Text;
        contact.Company = txbCompany.Text;
        if (ddlPositionID.SelectedItem != null)
        {
            contact.PositionID = ddlPositionID.SelectedItem.Value;
        }
        if (ddlJobID.SelectedItem != null)
        {
            contact.JobID = ddlJobID.SelectedItem.Value;
        }
        if (ddlBranchID.SelectedItem != null)
        {
            contact.BranchID = ddlBranchID.SelectedItem.Value;
        }
        if (ddlEmployeeID.SelectedItem != null)
        {
            contact.EmployeeID = ddlEmployeeID.SelectedItem.Value;
        }
        if (ddlDepartementID.SelectedItem != null)
        {
            contact.DepartementID = ddlDepartementID.SelectedItem.Value;
        }
        contact.DateOfBirth = txbDateOfBirth.Text;
        contact.CompanyFormation = txbCompanyFormation.Text;
        if (ddlSexID.SelectedItem != null)
        {
            contact.SexID = ddlSexID.SelectedItem.Value;
        }
        if (ddlMaritalStatusID.SelectedItem != null)
        {
            contact.MaritalStatusID = ddlMaritalStatusID.SelectedItem.Value;
        }
        contact.Middlename = txbMiddleName.Text;
        contact.JobPosition = txbPosition.Text;
        contact.Job = txbJob.Text;
        contact.Branch = txbBranch.Text;
        contact.Employee = txbEmployee.Text;
        contact.Departement = txbDepartement.Text;
        contact.Address1 = txbAddress1.Text;
        contact.Address2 = txbAddress2.Text;
        contact.PostBox = txbPostBox.Text;
        if (ddlCountryCode.SelectedItem != null)
        {
            contact.CountryCode = ddlCountryCode.SelectedItem.Value;
        }
        contact.PostalCode = txbPostalCode.Text;
        contact.City = txbCity.Text;
        contact.Region = txbRegion.Text;
        if (ddlRegion.SelectedItem != null)
        {
            contact.RegionID = ddlRegion.SelectedItem.Value;
        }
        contact.District = txbDistrict.Text;
        if (ddlDistrict.SelectedItem != null)
        {
            contact.DistrictID = ddlDistrict.SelectedItem.Value;
        }
        contact.Phone = txbPhone.Text;
        contact.PhoneCompany = txbPhoneCompany.Text;
        contact.Mobile = txbMobile.Text;
        contact.Fax = txbFax.Text;
        contact.Email = txbEmail.Text;
        contact.Web = txbWeb.Text;
        contact.Phone3 = txbPhone3.Text;
        contact.Phone4 = txbPhone4.Text;
        contact.Phone5 = txbPhone5.Text;
        contact.Email2 = txbEmail2.Text;
        contact.Web2 = txbWeb2.Text;

        // Status follows the form's opt-in mode: "2" or "3" gives 2, anything else gives 3.
        contact.ContactStatus = "3";
        if (this.Address.GetOptInMode(Convert.ToInt32(VisibleForm)) == "2")
        {
            contact.ContactStatus = "2";
        }
        if (this.Address.GetOptInMode(Convert.ToInt32(VisibleForm)) == "3")
        {
            contact.ContactStatus = "2";
        }

        // A generated password is used unless the user typed one, in which case the typed one
        // wins.
        contact.Password = Address.getPassword();
        if (txbPassword.Text != "")
        {
            contact.Password = txbPassword.Text;
        }
        if (ddlLanguageID.SelectedItem != null)
        {
            contact.LanguageID = ddlLanguageID.SelectedItem.Value;
        }
        if (ddlMailFormatID.SelectedItem != null)
        {
            contact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
        }
        contact.Comment = txbComment.Text;
        // A code is generated by Address.getCode for each contact built here.
        contact.Code = Address.getCode();
        contact.Supplement1 = txbSupplement1.Text;
        contact.Supplement2 = txbSupplement2.Text;
        contact.Supplement3 = txbSupplement3.Text;
        contact.Supplement4 = txbSupplement4.Text;
        contact.Supplement5 = txbSupplement5.Text;
        if (ddlSupplement1.SelectedItem != null)
        {
            contact.Supplement1ID = ddlSupplement1.SelectedItem.Value;
        }
        if (ddlSupplement2.SelectedItem != null)
        {
            contact.Supplement2ID = ddlSupplement2.SelectedItem.Value;
        }
        if (ddlSupplement3.SelectedItem != null)
        {
            contact.Supplement3ID = ddlSupplement3.SelectedItem.Value;
        }
        if (ddlSupplement4.SelectedItem != null)
        {
            contact.Supplement4ID = ddlSupplement4.SelectedItem.Value;
        }
        
        // The client address is recorded from the request.
        contact.IP = Request.UserHostAddress;

    }
    #endregion

    #region loadFromContact
    /// <summary />
    /// Load
    /// </summary>
    private void loadFromContact(Renmenex.Contact.Contact Contact)
    {
        // IDs are assigned only when non-empty. A non-empty ID that is missing from the bound list
        // throws, and because Page_Load catches it, the fields after that point stay unfilled.
        if (!string.IsNullOrEmpty(Contact.SalutationID))
        {
            ddlSalutationID.SelectedValue = Contact.SalutationID;
        }
       
        if (!string.IsNullOrEmpty(Contact.TitleID))
        {
            ddlTitleID.SelectedValue = Contact.TitleID;
        }

        // Text fields are copied as they are; a null value leaves the box empty.
        txbSurName.Text = Contact.SurName;
        txbFirstName.Text=Contact.FirstName;
        txbCompany.Text=Contact.Company;

        if (!string.IsNullOrEmpty(Contact.PositionID))
        {
            ddlPositionID.SelectedValue = Contact.PositionID;
        }
        
        if (!string.IsNullOrEmpty(Contact.JobID))
        {
            ddlJobID.SelectedValue = Contact.JobID;
        }
       
        if (!string.IsNullOrEmpty(Contact.BranchID))
        {
            ddlBranchID.SelectedValue = Contact.BranchID;
        }
       
        if (!string.IsNullOrEmpty(Contact.EmployeeID))
        {
            ddlEmployeeID.SelectedValue = Contact.EmployeeID;
        }

        if (!string.IsNullOrEmpty(Contact.DepartementID))
        {
            ddlDepartementID.SelectedValue = Contact.DepartementID;
        }
        txbDateOfBirth.Text = Contact.DateOfBirth;
        txbCompanyFormation.Text = Contact.CompanyFormation;

        if (!string.IsNullOrEmpty(Contact.SexID))
        {
            ddlSexID.SelectedValue = Contact.SexID;
        }
        
        if (!string.IsNullOrEmpty(Contact.MaritalStatusID))
        {
            ddlMaritalStatusID.SelectedValue = Contact.MaritalStatusID;
        }
        txbMiddleName.Text = Contact.Middlename;
        txbPosition.Text = Contact.JobPosition;
        txbJob.Text = Contact.Job;
        txbBranch.Text = Contact.Branch;
        txbEmployee.Text = Contact.Employee;
        txbDepartement.Text = Contact.Departement;
        txbAddress1.Text = Contact.Address1;
        txbAddress2.Text = Contact.Address2;
        txbPostBox.Text = Contact.PostBox;
        
        if (!string.IsNullOrEmpty(Contact.CountryCode))
        {
            ddlCountryCode.SelectedValue = Contact.CountryCode;
        }
        
        txbPostalCode.Text = Contact.PostalCode;
        txbCity.Text = Contact.City;
        txbRegion.Text = Contact.Region;
        
        if (!string.IsNullOrEmpty(Contact.RegionID))
        {
            ddlRegion.SelectedValue = Contact.RegionID;
        }
        txbDistrict.Text = Contact.District;
        
        if (!string.IsNullOrEmpty(Contact.DistrictID))
        {
            ddlDistrict.SelectedValue = Contact.DistrictID;
        }
        txbPhone.Text = Contact.Phone;
        txbPhoneCompany.Text = Contact.PhoneCompany;
        txbMobile.Text = Contact.Mobile;
        txbFax.Text = Contact.Fax;
        txbEmail.Text = Contact.Email;
        txbWeb.Text = Contact.Web;
        txbPhone3.Text = Contact.Phone3;
        txbPhone4.Text = Contact.Phone4;
        txbPhone5.Text = Contact.Phone5;
        txbEmail2.Text = Contact.Email2;
        txbWeb2.Text = Contact.Web2;
  
        Contact.Password = this.Address.getPassword();
        if (txbPassword.Text != "")
        {
            txbPassword.Text = Contact.Password;
        }
        if (!string.IsNullOrEmpty(Contact.LanguageID))
        {
            ddlLanguageID.SelectedValue = Contact.LanguageID;
        }

        if (!string.IsNullOrEmpty(Contact.MailFormatID))
        {
            ddlMailFormatID.SelectedValue = Contact.MailFormatID;
        }
        txbComment.Text = Contact.Comment;

        txbSupplement1.Text = Contact.Supplement1;
        txbSupplement2.Text = Contact.Supplement2;
        txbSupplement3.Text = Contact.Supplement3;
        txbSupplement4.Text = Contact.Supplement4;
        txbSupplement5.Text = Contact.Supplement5;
       
        if (!string.IsNullOrEmpty(Contact.Supplement1ID))
        {
            ddlSupplement1.SelectedValue = Contact.Supplement1ID;
        }

        if (!string.IsNullOrEmpty(Contact.Supplement2ID))
        {
            ddlSupplement2.SelectedValue = Contact.Supplement2ID;
        }

        if (!string.IsNullOrEmpty(Contact.Supplement3ID))
        {
            ddlSupplement3.SelectedValue = Contact.Supplement3ID;
        }
        
        if (!string.IsNullOrEmpty(Contact.Supplement4ID))
        {
            ddlSupplement4.SelectedValue = Contact.Supplement4ID;
        }
            
        
    }
    #endregion

    #region InitLists
    /// <summary />
    /// Binds the selection lists.
    /// </summary>
    private void InitLists()
    {
        // Load(0) fetches all unit languages for the language list.
        CULanguages.Load(0); // Get all unit languages
        ddlLanguageID.DataSource = CULanguages;
        ddlLanguageID.DataBind();

        // Most lists are built in MaskLanguage and passed false as a second argument; the
        // salutation list takes the same two values in the opposite order.
        ddlCountryCode.DataSource = new Renmenex.Contact.Countries(MaskLanguage, false);
        ddlCountryCode.DataBind();

        ddlTitleID.DataSource = new Renmenex.Contact.Titles(MaskLanguage, false);
        ddlTitleID.DataBind();

        ddlSalutationID.DataSource = new Renmenex.Contact.Salutations(false, MaskLanguage);
        ddlSalutationID.DataBind();

        ddlPositionID.DataSource = new Renmenex.Contact.Positions(MaskLanguage, false);
        ddlPositionID.DataBind();

        ddlJobID.DataSource = new Renmenex.Contact.Jobs(MaskLanguage, false);
        ddlJobID.DataBind();

        ddlBranchID.DataSource = new Renmenex.Contact.Branches(MaskLanguage, false);
        ddlBranchID.DataBind();

        // The employee list and the mail format list are the ones here that take no language
        // argument.
        ddlEmployeeID.DataSource = new Renmenex.Contact.EmployeeNumbers();
        ddlEmployeeID.DataBind();

        ddlDepartementID.DataSource = new Renmenex.Contact.Departments(MaskLanguage, false);
        ddlDepartementID.DataBind();

        ddlSexID.DataSource = new Renmenex.Contact.Sexes(MaskLanguage, false);
        ddlSexID.DataBind();

        ddlMaritalStatusID.DataSource = new Renmenex.Contact.MaritalStates(MaskLanguage, false);
        ddlMaritalStatusID.DataBind();

        ddlMailFormatID.DataSource = new Renmenex.Contact.MailFormats(false);
        ddlMailFormatID.DataBind();

        ddlRegion.DataSource = new Renmenex.Contact.Regions(MaskLanguage, false);
        ddlRegion.DataBind();

        ddlDistrict.DataSource = new Renmenex.Contact.Districts(MaskLanguage, false);
        ddlDistrict.DataBind();

        // The four supplement lists share one source type and differ only in their number, 1 to 4.
        ddlSupplement1.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false,1);
        ddlSupplement1.DataBind();

        ddlSupplement2.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false,2);
        ddlSupplement2.DataBind();

        ddlSupplement3.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false,3);
        ddlSupplement3.DataBind();

        ddlSupplement4.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false,4);
        ddlSupplement4.DataBind();
 
}
#endregion

    #region OnInit
    /// <summary />
    /// OnInit
    /// </summary>
    protected override void OnInit(EventArgs e)
    {
        //
        // CODEGEN: This call is required by the ASP.NET Web Form Designer.
        //
        InitializeComponent();
        base.OnInit(e);
    }

    /// <summary>
    /// Required method for Designer support - do not modify
    /// the contents of this method with the code editor.
    /// </summary>
    private void InitializeComponent()
    {
    }
    #endregion

    /// <summary />
    /// GetCheckedValue
    /// </summary>
    private void GetCheckedValue()
    {
        // Splitting on "]" and removing empty parts turns "[12_a][15_b]" into "[12_a" and "[15_b";
        // the "[" is removed below.
        string[] LangFormNameList = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

        // CatTopicID is wrapped in commas so that IDs can be matched as ",ID,". For example "3"
        // becomes ",3,", and an empty value becomes ",".
        if (!CatTopicID.EndsWith(","))
            CatTopicID += ",";

        if (!CatTopicID.StartsWith(","))
            CatTopicID = "," + CatTopicID;

        // Each entry is the name of a posted form field; the part before the first "_" is the
        // category ID.
        foreach (string s in LangFormNameList)
        {
            string CategoryName = s.Replace("[", "");
            string Value = Utility.GetFormRequest(CategoryName, "");
            // Temp[0] is the category ID, for example "12" from "12_a".
            string[] Temp = CategoryName.Split('_');
            
            // A non-empty posted value marks the category as chosen: its ID is added to CatTopicID
            // once, and its value is stored, replacing any earlier value for that ID.
            if (Value != string.Empty)
            {
                // The comma-wrapped search stops "2" from matching inside ",12,"; ",3," with ID 12
                // becomes ",3,12,".
                if (CatTopicID.IndexOf(("," + (Temp[0] + ","))) < 0)
                    CatTopicID += Temp[0] + ",";

                // Removing the key before Add lets a later name with the same ID overwrite the
                // value instead of throwing on a duplicate key.
                if (languageCheckedList.ContainsKey(Temp[0]))
                    languageCheckedList.Remove(Temp[0]);

                languageCheckedList.Add(Temp[0], Value);
            }
            else
            {
                // An empty value removes the ID from CatTopicID, unless an earlier name with the
                // same ID was already chosen; for example ",3,12," without 12 becomes ",3,".
                if (CatTopicID.IndexOf(("," + (Temp[0] + ","))) >= 0 && !languageCheckedList.ContainsKey(Temp[0]))
                    CatTopicID = CatTopicID.Replace(("," + (Temp[0] + ",")), ",");
            }
        }
    }
}
}
