/*
 * Lets a contact reached through a newsletter link view and edit their own contact record in a
 * public form. Each request, Page_Load checks the contact id from the query string, loads that
 * contact, derives the display language from it and fills the fixed texts from a named labelling
 * set. On the first request only, it binds the lookup lists, applies per-form visibility,
 * required-field and hidden-field rules read from the database, and copies the contact into the
 * controls. These rules find controls by name, joining a prefix such as lbl, row, addrow, rfv,
 * rva, txb or ddl to the field name stored in the database. On save, the validated input is
 * written onto a freshly loaded contact and stored, and a valid newsletter delivery id in the
 * query string makes the visit and the change be recorded against that delivery.
 */
namespace Renmenex.PublicForms.UI
{
	using Renmenex.ContentUpdate;
	using System;
	using System.Data;
	using System.Drawing;
	using System.Web;
	using System.Web.UI.WebControls;
	using System.Web.UI.HtmlControls;
	
    /// <summary>
    /// Each form field is a group of controls whose names differ only in prefix: a row container, a
    /// label, a caption literal, a validator and an input. The rule methods rely on this, so
    /// renaming a control changes which database field it answers to.
    /// </summary>
    public class NewsletterAddress : System.Web.UI.UserControl 
	{
        /// <summary>
        /// Helper objects are created anew in every Page_Load; the values below are the defaults
        /// only until that runs.
        /// </summary>
        protected ContentUpdate.Language CULanguage;
        protected ContentUpdate.Languages CULanguages;
        protected ContentUpdate.Field CULabelling;
        protected Renmenex.Contact.Labelling DBLabelling;
        protected Renmenex.Contact.Formfield Formfield;
        protected Renmenex.Contact.Contact Contact;
        
        /// <summary>
        /// Rule tables fetched for the chosen form number; each method reads only the first table
        /// of its DataSet.
        /// </summary>
        protected DataSet DSContact;
        protected DataSet DSVisibleFields;
        protected DataSet DSObligatoryFields;
        protected DataSet DSHiddenFields;

        protected RangeValidator rvaSalutationID;
        protected HtmlTable tblPerson;

        /// <summary>
        /// Language id returned by GetActiveLanguage; it is passed through Convert.ToInt32 in
        /// Page_Load and InitLists, so a non-numeric value throws a FormatException there.
        /// </summary>
        protected String Language;
        /// <summary>
        /// Delivery id from the "nd" query parameter, "0" when absent; it is read again on every
        /// request, postbacks included.
        /// </summary>
        protected String NDID;
        /// <summary>
        /// Reset to false and recomputed in every Page_Load, which runs before the click handlers,
        /// so butSave_Click sees the value for the current request.
        /// </summary>
        protected bool countUser;
        
        /// <summary>
        /// Form number that selects the rule rows: 7 when ContactTypeID is "2", otherwise 1. It is
        /// a plain field, so it is set only on the first request and is not kept across postbacks.
        /// </summary>
        protected int FormularID;

        protected HtmlGenericControl MessageInfo;
        protected HtmlGenericControl MessageLabel;
        protected ValidationSummary ValidationSummary1;

        protected HtmlGenericControl rowEmail;
        protected Label EmailLabel;
        protected Literal lblEmail;
        protected RequiredFieldValidator rfvEmail;
        protected RegularExpressionValidator revEmail;
        protected TextBox txbEmail;

        protected HtmlGenericControl rowMailFormatID;
        protected Label MailFormatIDLabel;
        protected Literal lblMailFormatID;
        protected RangeValidator rvaMailFormatID;
        protected DropDownList ddlMailFormatID;

        protected HtmlGenericControl rowSalutationID;
        protected Literal lblSalutationID;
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

        /// <summary>
        /// rowComment is the only field here that also has an addrow container; setVisibleFields
        /// switches addrowComment together with rowComment.
        /// </summary>
        protected HtmlGenericControl rowComment;
        protected Label CommentLabel;
        protected Literal lblComment;
        protected HtmlGenericControl addrowComment;
        protected TextBox txbComment;

        protected Button butSave;
        protected Button butClear;
        /// <summary>
        /// Holds the contact id. Page_Load overwrites it on every request with the result of the
        /// permission check, and setFormContent then sets it to Contact.ContactID.
        /// </summary>
        protected TextBox txbCode;
        protected TextBox txbOID;
        protected TextBox txbCID;
        protected TextBox txbNDID;

        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

		public NewsletterAddress()
		{
		}

		protected void Page_Load(object sender, System.EventArgs e)
		{
            // New instances are made on every request, including postbacks, so no contact state is
            // carried from one request to the next except what the controls hold.
            Contact = new Renmenex.Contact.Contact();
            CULanguage = new ContentUpdate.Language();
            CULanguages = new ContentUpdate.Languages();
            DBLabelling = new Renmenex.Contact.Labelling();
            CULabelling = new ContentUpdate.Field();
            Formfield = new Renmenex.Contact.Formfield();

            // The "ci" id (default "0") and the "co" value (default "") go through a
            // read-permission check, and its result becomes the contact id used for loading,
            // saving and the delivery records.
            txbCID.Text = UtilityCheck.CheckContactPermission(Utility.GetQueryString("ci", "0"), Utility.GetQueryString("co", ""), Permission.read);
      
            // The contact must be loaded before the language lookup, which takes the contact's
            // LanguageID.
            Contact.Load(txbCID.Text);

            // Setting the language
            Language = CULanguage.GetActiveLanguage(Contact.LanguageID);

			// Fixed texts are looked up in the "user_address_B" set for this language; LoadByName
			// must come after LanguageCode is set, and the Fields indexer is read by key name.
			CULabelling.LanguageCode = Convert.ToInt32(Language);
            DBLabelling = new Renmenex.Contact.Labelling(Language);

            // Setting up all strings on the form
            CULabelling.LoadByName("user_address_B");

            MessageLabel.InnerHtml = CULabelling.Fields["MessageLabel"].Value;
            ValidationSummary1.HeaderText = CULabelling.Fields["HeaderLabel"].Value;

            // Button captions go through EditorReplaceUmlaut with the flag true before being
            // assigned.
            butSave.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);
            butClear.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);

            // Hidden on every request; only a successful save in butSave_Click, which runs after
            // Page_Load, makes the message visible again.
            MessageInfo.Visible = false;

            // Everything in this block runs on the first GET only. Later postbacks keep the list
            // items, selections, visibility, validator settings and CSS classes through view state
            // instead of rebuilding them, which would overwrite what the user typed.
            if (!Page.IsPostBack)
            {
                // InitLists binds the lists that setHiddenFields and setFormContent then select
                // values in, so this order must stay: bind, apply rules, fill values.
                Contact.Load(txbCID.Text);

                // Setting all titles of the form
                InitLists();
                // Any ContactTypeID other than "2", including an empty one, falls through to form
                // 1.
                if (Contact.ContactTypeID == "2")
                    //Firmenkontakt
                    FormularID = 7;
                else
                    //Personenkontakt
                    FormularID = 1;

                // Welche Felder sind sichtbar
                setVisible(FormularID);
                // Required-field rules come after visibility so that validators are enabled for
                // the same form number whose rows are shown.
                setObligatoryFields(FormularID);
                // setHiddenFields selects the current language in ddlLanguageID, but
                // setFormContent runs next and clears and reselects that list from
                // Contact.LanguageID.
                setHiddenFields(FormularID);
                
                // Setzen des Formularinhalts
                setFormContent(txbCID.Text);
            }

            // The flag is cleared before the check so that a request without a valid delivery id
            // never counts a change.
            countUser = false;
            NDID = Utility.GetQueryString("nd", "0");   // &nd=123 = Newsletter Delivery ID

            //Check ob Newsletter-Delivery-ID richtig
            if (UtilityCheck.CheckNewsletterDeliveryID(NDID))
            {
                countUser = true;
                // The "user_info" set is loaded only after all form texts have been read from
                // "user_address_B", so the form captions are already applied.
                CULabelling.LoadByName("user_info");
                if (!Page.IsPostBack)
                {
                    // The click is recorded only on the first GET, so postbacks from the same page
                    // view do not record it again. The arguments include the contact id, the
                    // "UserAddress" text and whether the request is an admin click.
                    Utility.SaveDeliveryClick(NDID, "-10", txbCID.Text, "101", CULabelling.Fields["UserAddress"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));
                }
            }
		}

		#region private Methods

        /// <summary>
        /// Applies the visibility rows of the given form: each row's "formfield" name and "visible"
        /// flag (converted with Convert.ToBoolean) go to setVisibleFields in table order.
        /// </summary>
        private void setVisible(int Form)
        {
            lblEmail.Text = Form.ToString();

            DSVisibleFields = Formfield.VisibleFields(Form);
            for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++)
                setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
            
        }

        /// <summary>
        /// For a field name such as "SurName" this sets the text of lblSurName from the labelling
        /// strings, then the Visible of rowSurName and addrowSurName. FindControl returns null for
        /// a missing name, and the resulting NullReferenceException, or an InvalidCastException, is
        /// swallowed. Names must match exactly: "adrMiddleName" finds lbladrMiddleName and
        /// rowadrMiddleName, while "MiddleName" does not.
        /// </summary>
        private void setVisibleFields(string row, bool visible) 
        {
            try
            {
                ((Literal)this.FindControl("lbl" + row)).Text = DBLabelling.GetString(row);
            }
            catch { }
            // Kept apart from the label step so that a missing label does not stop the visibility
            // change. Within this block, a missing row control skips the addrow control too, while
            // a found row control keeps its new visibility even when no addrow control exists,
            // which is the case for most fields.
            try
            {
                this.FindControl("row" + row).Visible = visible;
                this.FindControl("addrow" + row).Visible = visible;
            }
            catch { }
        }

        /// <summary>
        /// For each row of the form's obligatory table, enables or disables the matching
        /// validators. The "obligatory" column is unboxed with a direct (bool) cast outside any
        /// try, so a DBNull or non-boolean value throws out of the method.
        /// </summary>
        private void setObligatoryFields(int formular)
        {
            DSObligatoryFields = Formfield.ObligatoryFields(formular);

            for (int i = 0; i < DSObligatoryFields.Tables[0].Rows.Count; i++)
            {
                string row = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();
                bool obligatory = (bool)DSObligatoryFields.Tables[0].Rows[i]["obligatory"];

                // Text fields have an rfv validator and dropdowns an rva validator; both lookups
                // are tried for every name, and whichever control does not exist fails inside its
                // own try. For "TitleID" the rfv block aborts at the first lookup, while the rva
                // block enables rvaTitleID and styles ddlTitleID.
                if (obligatory)
                {
                    //activate the error messages
                    try
                    {
                        ((RequiredFieldValidator)this.FindControl("rfv" + row)).Enabled = true;
                        ((RequiredFieldValidator)this.FindControl("rfv" + row)).ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
                        
                        // make bold font if the value is obligatory

                        if (row == "City")
                        {
                            ((TextBox)this.FindControl("txb" + row)).CssClass = "MiddleValidation";
                        }
                        else if (row == "PostalCode")
                        {
                            ((TextBox)this.FindControl("txb" + row)).CssClass = "SmallValidation";
                        }
                        else 
                        {
                            ((TextBox)this.FindControl("txb" + row)).CssClass = "validation";
                        }
                    }
                    catch { }
                    
                    // The error message is the field's labelling string with every "*" removed, so
                    // a caption "Surname*" becomes "Surname". An exception at any step leaves the
                    // remaining steps of this block undone.
                    try
                    {
                        ((RangeValidator)this.FindControl("rva" + row)).Enabled = true;
                        ((RangeValidator)this.FindControl("rva" + row)).ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
                        ((DropDownList)this.FindControl("ddl" + row)).CssClass = "validation";
                    }
                    catch { }
                }
                else
                {
                    //deactivate the error messages
                    try
                    {
                        ((RequiredFieldValidator)this.FindControl("rfv" + row)).Enabled = false;
                    }
                    catch { }
                    // Disabling is done for both prefixes as well, because the rule row does not
                    // say which kind of control the field uses.
                    try
                    {
                        ((RangeValidator)this.FindControl("rva" + row)).Enabled = false;
                    }
                    catch { }
                }
            }            
        }

        /// <summary>
        /// Reads the hidden-field rows of the form; only the name "LanguageID" is acted on, and any
        /// other name in the table is passed over.
        /// </summary>
        private void setHiddenFields(int formular)
        {
            DSHiddenFields = Formfield.HiddenFields(formular);

            for (int i = 0; i < DSHiddenFields.Tables[0].Rows.Count; i++)
            {
                string row = DSHiddenFields.Tables[0].Rows[i]["formfield"].ToString();

                if (row == "LanguageID")
                {
                    // Clearing the selection first prevents a second selected item, which a
                    // DropDownList rejects when it renders. FindByValue returns null when the
                    // language is not in the bound list, and the NullReferenceException here is
                    // not caught.
                    ddlLanguageID.SelectedIndex = -1;
                    //don't use SelectedValue to set the value is not working
                    ddlLanguageID.Items.FindByValue(Language).Selected = true;
                    // Only the row container is hidden; the dropdown stays a member of the form,
                    // and setContactContent still reads it on save.
                    this.FindControl("rowLanguageID").Visible = false;
                }
                
            }
        }

        /// <summary>
        /// Runs on a postback after Page_Load. Page.IsValid reflects the validators enabled by
        /// setObligatoryFields on the first request.
        /// </summary>
        protected void butSave_Click(object sender, System.EventArgs e)
        {
			if (Page.IsValid)
			{
				// The save goes ahead only when CheckContactEmail accepts the contact id with the
				// entered address; otherwise nothing is stored and no message is shown.
				if (UtilityCheck.CheckContactEmail(txbCID.Text, txbEmail.Text))
				{
				// NewsletterChangeData Save to DB
				Contact.Load(txbCID.Text);
                // The contact is reloaded just before its properties are overwritten, so any
                // properties this form does not set keep their stored values.
                setContactContent();
                Contact.Save();
	                if (countUser)
    		        {
                        // Done after Contact.Save, and only when this request's delivery id passed
                        // CheckNewsletterDeliveryID.
                        Utility.SaveDeliveryChangeCount(NDID, "-10", txbCID.Text);
					}
				// Set after the save so the success message appears only when Contact.Save has
				// returned without throwing.
				MessageInfo.Visible = true;
				}
			}
        }

        protected void butClear_Click(object sender, System.EventArgs e)
        {
			// Redirects to the full current URL, query string included, so the next request is a
			// fresh GET that rebuilds the form from the stored contact and discards the edits.
			Response.Redirect(Request.Url.AbsoluteUri);
		}

		/// <summary>
		/// Copies every input back onto Contact, including fields in hidden rows, whose values are
		/// those filled in by setFormContent unless edited. For list controls it takes
		/// SelectedItem.Value; a list bound with no items gives a null SelectedItem and a
		/// NullReferenceException.
		/// </summary>
		private void setContactContent()
		{
			//get the formdata for saving in database
			//-------------------------------
                Contact.SalutationID = ddlSalutationID.SelectedItem.Value;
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
				// A blank password box leaves the stored password in place, since setFormContent
				// never writes the password into the form.
				if (txbPassword.Text != "")
				{
                	Contact.Password = txbPassword.Text;
				}
                Contact.LanguageID = ddlLanguageID.SelectedItem.Value;
                Contact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
                Contact.Comment = txbComment.Text;
                // The Code value written back here is the one setFormContent put into txbCode on
                // the first request.
                Contact.Code = txbCode.Text;
                Contact.Supplement1 = txbSupplement1.Text;
                Contact.Supplement2 = txbSupplement2.Text;
                Contact.Supplement3 = txbSupplement3.Text;
                Contact.Supplement4 = txbSupplement4.Text;
                Contact.Supplement5 = txbSupplement5.Text;
                Contact.Supplement1ID = ddlSupplement1.SelectedItem.Value;
                Contact.Supplement2ID = ddlSupplement2.SelectedItem.Value;
                Contact.Supplement3ID = ddlSupplement3.SelectedItem.Value;
                Contact.Supplement4ID = ddlSupplement4.SelectedItem.Value;
		}

        /// <summary>
        /// Fills the controls from the Contact field loaded in Page_Load, not from the ContactID
        /// argument. Each list value is selected by FindByValue, which returns null when the stored
        /// value is not among the bound items, and the resulting NullReferenceException is not
        /// caught, so every stored id must exist in its list.
        /// </summary>
        private void setFormContent(string ContactID)
        {
            //get the data from the database
            //-------------------------------
                    ddlSalutationID.Items.FindByValue(Contact.SalutationID).Selected = true;
                    
                    // Each dropdown is cleared before its item is marked, so that only one item is
                    // selected.
                    ddlTitleID.SelectedIndex = -1;
                    ddlTitleID.Items.FindByValue(Contact.TitleID).Selected = true;

                    txbSurName.Text = Contact.SurName;
                    txbFirstName.Text = Contact.FirstName;
                    txbCompany.Text = Contact.Company;

                    ddlPositionID.SelectedIndex = -1;
                    ddlPositionID.Items.FindByValue(Contact.PositionID).Selected = true;
                    ddlJobID.SelectedIndex = -1;
                    ddlJobID.Items.FindByValue(Contact.JobID).Selected = true;
                    ddlBranchID.SelectedIndex = -1;
                    ddlBranchID.Items.FindByValue(Contact.BranchID).Selected = true;
                    ddlEmployeeID.SelectedIndex = -1;
                    ddlEmployeeID.Items.FindByValue(Contact.EmployeeID).Selected = true;
                    ddlDepartementID.SelectedIndex = -1;
                    ddlDepartementID.Items.FindByValue(Contact.DepartementID).Selected = true;
                    txbDateOfBirth.Text = Contact.DateOfBirth;
                    txbCompanyFormation.Text = Contact.CompanyFormation;

                    ddlSexID.SelectedIndex = -1;
                    ddlSexID.Items.FindByValue(Contact.SexID).Selected = true;
                    ddlMaritalStatusID.SelectedIndex = -1;
                    ddlMaritalStatusID.Items.FindByValue(Contact.MaritalStatusID).Selected = true;

                    txbMiddleName.Text = Contact.Middlename;
                    txbPosition.Text = Contact.JobPosition;
                    txbJob.Text = Contact.Job;
                    txbBranch.Text = Contact.Branch;
                    txbEmployee.Text = Contact.Employee;
                    txbDepartement.Text = Contact.Departement;

                    txbAddress1.Text = Contact.Address1;
                    txbAddress2.Text = Contact.Address2;
                    txbPostBox.Text = Contact.PostBox;
                    ddlCountryCode.SelectedIndex = -1;
                    ddlCountryCode.Items.FindByValue(Contact.CountryCode).Selected = true;

                    txbPostalCode.Text = Contact.PostalCode;
                    txbCity.Text = Contact.City;
                    txbRegion.Text = Contact.Region;
            
                    ddlRegion.SelectedIndex = -1;
                    ddlRegion.Items.FindByValue(Contact.RegionID).Selected = true;

                    txbDistrict.Text = Contact.District;
					
                    ddlDistrict.SelectedIndex = -1;
                    ddlDistrict.Items.FindByValue(Contact.DistrictID).Selected = true;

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

                    // The contact id box is overwritten with the loaded record's id, which
                    // Page_Load replaces again with the checked id on each postback.
                    txbCID.Text = Contact.ContactID;

                    ddlLanguageID.SelectedIndex = -1;
                    ddlLanguageID.Items.FindByValue(Contact.LanguageID).Selected = true;
                    
                    ddlMailFormatID.SelectedIndex = -1;
                    ddlMailFormatID.Items.FindByValue(Contact.MailFormatID).Selected = true;

                    txbComment.Text = Contact.Comment;
                    txbCode.Text = Contact.Code;
                    txbSupplement1.Text = Contact.Supplement1;
                    txbSupplement2.Text = Contact.Supplement2;
                    txbSupplement3.Text = Contact.Supplement3;
                    txbSupplement4.Text = Contact.Supplement4;
                    txbSupplement5.Text = Contact.Supplement5;

                    ddlSupplement1.SelectedIndex = -1;
                    ddlSupplement1.Items.FindByValue(Contact.Supplement1ID).Selected = true;
                    ddlSupplement2.SelectedIndex = -1;
                    ddlSupplement2.Items.FindByValue(Contact.Supplement2ID).Selected = true;
                    ddlSupplement3.SelectedIndex = -1;
                    ddlSupplement3.Items.FindByValue(Contact.Supplement3ID).Selected = true;
                    ddlSupplement4.SelectedIndex = -1;
                    ddlSupplement4.Items.FindByValue(Contact.Supplement4ID).Selected = true;
        }
        
        /// <summary>
        /// Binds every lookup list for the current language and must run before any code that
        /// selects values in them. Most sources take the language id and false; Salutations takes
        /// them in the opposite order, EmployeeNumbers and MailFormats take no language, and
        /// Supplements also takes the slot number 1 to 4.
        /// </summary>
        private void InitLists()
        {
            // Throws a FormatException if Language is not numeric, before any list is bound.
            int intLanguage = Convert.ToInt32(Language);
            
            // Languages are loaded with the argument 0 rather than the current language id.
            CULanguages.Load(0);
            ddlLanguageID.DataSource = CULanguages;
            ddlLanguageID.DataBind();
            ddlCountryCode.DataSource = new Renmenex.Contact.Countries(intLanguage,false);
            ddlCountryCode.DataBind();
            ddlTitleID.DataSource = new Renmenex.Contact.Titles(intLanguage, false);
            ddlTitleID.DataBind();
           	ddlSalutationID.DataSource = new Renmenex.Contact.Salutations(false, intLanguage);
          	ddlSalutationID.DataBind();
            ddlPositionID.DataSource = new Renmenex.Contact.Positions(intLanguage, false);
            ddlPositionID.DataBind();
            ddlJobID.DataSource = new Renmenex.Contact.Jobs(intLanguage, false);
            ddlJobID.DataBind();
            ddlBranchID.DataSource = new Renmenex.Contact.Branches(intLanguage, false);
            ddlBranchID.DataBind();
            ddlEmployeeID.DataSource = new Renmenex.Contact.EmployeeNumbers();
            ddlEmployeeID.DataBind();
            ddlDepartementID.DataSource = new Renmenex.Contact.Departments(intLanguage, false);
            ddlDepartementID.DataBind();
            ddlSexID.DataSource = new Renmenex.Contact.Sexes(intLanguage, false);
            ddlSexID.DataBind();
            ddlMaritalStatusID.DataSource = new Renmenex.Contact.MaritalStates(intLanguage, false);
            ddlMaritalStatusID.DataBind();
            ddlMailFormatID.DataSource = new Renmenex.Contact.MailFormats(false);
            ddlMailFormatID.DataBind();
            ddlRegion.DataSource = new Renmenex.Contact.Regions(intLanguage, false);
            ddlRegion.DataBind();
            ddlDistrict.DataSource = new Renmenex.Contact.Districts(intLanguage, false);
            ddlDistrict.DataBind();
            // Each supplement list gets its own source, distinguished only by the slot number
            // passed as the third argument.
            ddlSupplement1.DataSource = new Renmenex.Contact.Supplements(intLanguage, false, 1);
            ddlSupplement1.DataBind();
            ddlSupplement2.DataSource = new Renmenex.Contact.Supplements(intLanguage, false, 2);
            ddlSupplement2.DataBind();
            ddlSupplement3.DataSource = new Renmenex.Contact.Supplements(intLanguage, false, 3);
            ddlSupplement3.DataBind();
            ddlSupplement4.DataSource = new Renmenex.Contact.Supplements(intLanguage, false, 4);
            ddlSupplement4.DataBind();
        }

		#endregion private Methods
    }
}
