/*
 * Registers a contact from a public survey form and sends the related notification mails. On each
 * load it takes the active language, merges the posted category checkboxes into a comma-delimited
 * topic list, and loads the survey given by the "si" query value to get the form ID. That form ID
 * then drives which rows and labels are shown, which validators are active, which fields are
 * preset and hidden, and which mails are sent. Dropdown binding and validator setup happen only on
 * the first request. On a valid save, the click handler looks up the e-mail, then creates,
 * re-creates or updates the contact, stores the chosen categories and sends the mails, all using
 * the fields Page_Load set earlier in the same request.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;

using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.MessageHandler;
using SendMessage = Renmenex.MessageHandler.SendMessage;
namespace Renmenex.PublicForms.UI
{

	/// <summary>
	/// Serializable user control derived from CUControl; all request state lives in the fields
	/// below and is rebuilt by Page_Load on every request.
	/// </summary>
	[Serializable]
	public class surveypollcontact : CUControl
	{
		private Query Query = new Query();
		private Address Address = new Address();
		private Utility Utility = new Utility();
		private UtilityCheck UtilityCheck = new UtilityCheck();
		private SendMessage SendMessage = new SendMessage();
		private PublicCategories PublicCategories = new PublicCategories();
		/// <summary>
		/// Maps a category id (the text before the first underscore of a posted checkbox name) to
		/// the posted value. GetCheckedValue fills it, and it is handed to PublicCategories before
		/// the category markup is built.
		/// </summary>
		private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();
		
		protected Renmenex.Contact.Contact Contact;
		protected Renmenex.ContentUpdate.Survey Survey;
		protected Renmenex.Contact.Formfield Formfield;
		protected Renmenex.ContentUpdate.Language CULanguage;
		protected Renmenex.ContentUpdate.Languages CULanguages;
		protected Renmenex.ContentUpdate.Obj CULabelling;
		protected Renmenex.Contact.Labelling DBLabelling;
		protected Renmenex.Contact.Categories Categories;
		/// <summary>
		/// Each DataSet is read through Tables[0], whose rows carry a "formfield" name plus a
		/// "visible" or "obligatory" column.
		/// </summary>
		protected DataSet DSVisibleFields, DSObligatoryFields, DSHiddenFields;
		/// <summary>
		/// Language code from the container's active language; it picks the label texts and the
		/// language of every bound list.
		/// </summary>
		protected int MaskLanguage;
		/// <summary>
		/// Form ID taken from the survey's FormID property; it selects visible, obligatory and
		/// hidden fields, the opt-in mode and the info mail names.
		/// </summary>
		protected int VisibleForm = new int();
		/// <summary>
		/// Comma-delimited category ids; GetCheckedValue wraps it in leading and trailing commas so
		/// ids can be matched as ",id,".
		/// </summary>
		protected string CatTopicID;
		/// <summary>
		/// Posted list of bracketed checkbox names, for example "[12_x][15_y]", which
		/// GetCheckedValue splits apart.
		/// </summary>
		protected string LangFormName;

		/// <summary>
		/// The controls below follow a prefix convention (row, lbl, rfv/rva, txb/ddl plus a field
		/// name). The helper methods build these names from database field names with FindControl,
		/// so a renamed control is silently skipped instead of raising an error.
		/// </summary>
		protected ValidationSummary ValidationSummary1;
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
		protected HtmlGenericControl addrowComment;
		protected TextBox txbComment;
		protected Literal CategoriesLiteral;
		/// <summary>
		/// Its text and onclick script are assigned only on the first request.
		/// </summary>
		protected Button SaveButton;


		/// <summary>
		/// Runs before the save click handler on a postback, so every field that butSave_Click
		/// reads is prepared here.
		/// </summary>
		protected void Page_Load(object  sender, EventArgs e)
		{
			Contact = new Renmenex.Contact.Contact();
			Survey = new Renmenex.ContentUpdate.Survey();
			CULanguage = new Renmenex.ContentUpdate.Language();
			CULanguages = new Renmenex.ContentUpdate.Languages();
			CULabelling = new Renmenex.ContentUpdate.Field();
			Formfield = new Renmenex.Contact.Formfield();
			Categories = new Renmenex.Contact.Categories();

			// When the control is hidden, none of the form setup below runs.
			if (Visible)
			{
				// get language
				MaskLanguage = 0;
				MaskLanguage = Convert.ToInt32(CULanguage.GetActiveLanguage(Container.LanguageCode.ToString()));
				CatTopicID = Utility.GetFormRequest("CatTopicID","");
				LangFormName = Utility.GetFormRequest("LangFormName","");
				
				
				
				// Must run after CatTopicID and LangFormName are read and before
				// LanguageCheckedList is handed over, because it rewrites both.
				GetCheckedValue();
				PublicCategories.LanguageCheckedList = languageCheckedList;
				
				VisibleForm = 4;
				// The "si" query value names the survey. Its FormID property, read next, replaces
				// the preset value 4 and decides the form configuration for the rest of the
				// request.
				Survey.Load(Convert.ToInt32(Utility.GetQueryString("si","")));

				VisibleForm = Convert.ToInt32(Survey.Properties["FormID"].Value);
				
				// Rebuilt on every request, postbacks included, from the form ID and the merged
				// checkbox state.
				CategoriesLiteral.Text = PublicCategories.getCategories(VisibleForm.ToString(), Container);
				
				// DBLabelling must exist before Labelling and setVisible run, since both call its
				// GetString.
				DBLabelling = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
				CULabelling = new Renmenex.ContentUpdate.Field();
				CULabelling.LanguageCode = Convert.ToInt32(MaskLanguage);
				Labelling();
				
				Formfield = new Renmenex.Contact.Formfield();
				// Runs on every request, so row visibility and label texts are applied again on
				// each postback.
				setVisible(VisibleForm);
				Contact = new Renmenex.Contact.Contact();

				// Validator setup and list binding happen only on the first request; on postbacks
				// these values are not set again here.
				if (!Page.IsPostBack)
				{
					setObligatoryFields(VisibleForm);
					InitLists();
					SaveButton.Text = Container.Fields["SaveButton"].Value;
					SaveButton.Attributes.Add("onclick", "NextContainer('1');");
				}
				// Runs after InitLists on the first request because it selects items that must
				// already be bound. On postbacks it resets the selection of hidden fields,
				// whatever was posted.
				setHiddenFields(VisibleForm);
			}
		}


		/// <summary>
		/// Reuses CULabelling for two content objects; every Fields read refers to whichever object
		/// LoadByName loaded last.
		/// </summary>
		private void Labelling()
		{
			// labeling of form
			CULabelling.LoadByName("user_reg_A_1");

			ValidationSummary1.HeaderText = CULabelling.Fields["HeaderText"].Value;

			// error messages
			CULabelling.LoadByName("Message_Labelling");
			revEmail.Enabled = true;
			// The asterisk is removed from the field label and the "Korrekt" text is appended. For
			// example, a label "Email*" becomes "Email " followed by that text.
			revEmail.ErrorMessage = DBLabelling.GetString("Email").Replace("*","") + " " + CULabelling.Fields["Korrekt"].Value;
		}



		/// <summary>
		/// Applies visibility for each row of the form's visible-field table; Convert.ToBoolean
		/// turns the "visible" column into the flag.
		/// </summary>
		private void setVisible(int Form)
		{
			DSVisibleFields = Formfield.VisibleFields(Form);
			for (int i=0;i<DSVisibleFields.Tables[0].Rows.Count;i++)
			{
				setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
			}
		}


		/// <summary>
		/// The label text is set for every listed field, even hidden ones. FindControl returns null
		/// for an unknown name, and the resulting exception is swallowed by the empty catch blocks.
		/// </summary>
		private void setVisibleFields(string row, bool visible)
		{
			Literal Literal;
			try
			{
				Literal = (Literal) FindControl("lbl" + row);
				Literal.Text = DBLabelling.GetString(row);
			}
			catch
			{}
			// If the row control exists but its "addrow" twin does not, the row is still set
			// before the exception is swallowed. Of the declared controls, only addrowComment uses
			// that prefix.
			try
			{
				FindControl("row" + row).Visible = visible;
				FindControl("addrow" + row).Visible = visible;
			}
			catch
			{}
		}


		/// <summary>
		/// For each field, a required validator with a TextBox or a range validator with a
		/// DropDownList is toggled. Usually only one of the two pairs exists, so the other try
		/// block fails quietly.
		/// </summary>
		private void setObligatoryFields(int formular)
		{
			DSObligatoryFields = Formfield.ObligatoryFields(formular);
			for (int i=0;i<DSObligatoryFields.Tables[0].Rows.Count;i++)
			{
				string formfield = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();
				// The direct cast needs the column to hold a boolean; a DBNull or other type
				// throws here, outside the try blocks.
				bool obligatory = (bool) DSObligatoryFields.Tables[0].Rows[i]["obligatory"];

				if (obligatory)
				{
					try
					{
						RequiredFieldValidator RequiredFieldValidator = 
							(RequiredFieldValidator) FindControl("rfv" + formfield);
						// The validator is enabled before the TextBox lookup. If "txb" plus the
						// name is missing, the validator stays enabled and only the CSS step is
						// lost.
						RequiredFieldValidator.Enabled = true;
						RequiredFieldValidator.ErrorMessage = DBLabelling.GetString(formfield).Replace("*","");
						TextBox TextBox = (TextBox) FindControl("txb" + formfield);
						// City and PostalCode are declared under the shared rowPostalCode, so they
						// get their own validation classes instead of the general one.
						if (formfield == "City")
						{
							TextBox.CssClass = "MiddleValidation";
						}
						else if (formfield == "PostalCode")
						{
							TextBox.CssClass = "SmallValidation";
						}
						else
						{
							TextBox.CssClass = "validation";
						}
					}
					catch
					{}
					try
					{
						RangeValidator RangeValidator = 
							(RangeValidator) FindControl("rva" + formfield);
						RangeValidator.Enabled = true;
						RangeValidator.ErrorMessage = DBLabelling.GetString(formfield).Replace("*","");
						DropDownList DropDownList = (DropDownList) FindControl("ddl" + formfield);
						DropDownList.CssClass = "validation";
					}
					catch
					{}
				}
				else
				{
					// Non-obligatory fields have both validators switched off explicitly, so the
					// markup's default Enabled value does not decide.
					try
					{
						RequiredFieldValidator RequiredFieldValidator = 
							(RequiredFieldValidator) FindControl("rfv" + formfield);
						RequiredFieldValidator.Enabled = false;
					}
					catch
					{}
					try
					{
						RangeValidator RangeValidator = 
							(RangeValidator) FindControl("rva" + formfield);
						RangeValidator.Enabled = false;
					}
					catch
					{}
				}
			}

			// Set unconditionally, so the salutation validator has a message even when the
			// database does not mark SalutationID as obligatory; its Enabled state still comes
			// from the loop.
			rfvSalutationID .ErrorMessage = DBLabelling.GetString("SalutationID").Replace("*","");
		}


		/// <summary>
		/// For the two fields this form hides, it preselects a value and hides the row, so
		/// setContact still reads a definite selection.
		/// </summary>
		private void setHiddenFields(int formular)
		{
			DSHiddenFields = Formfield.HiddenFields(formular);
			for (int i=0;i<DSHiddenFields.Tables[0].Rows.Count;i++)
			{
				string formfield = DSHiddenFields.Tables[0].Rows[i]["formfield"].ToString();

				if (formfield == "LanguageID")
				{
					// The existing selection is cleared first; otherwise two items would be
					// selected, which a DropDownList rejects when rendering.
					ddlLanguageID.SelectedIndex = -1;
					// If no item has the current language value, FindByValue returns null and this
					// line throws, since there is no try block here.
					ddlLanguageID.Items.FindByValue(MaskLanguage.ToString()).Selected = true;
					FindControl("rowLanguageID").Visible = false;
				}
				if (formfield == "MailFormatID")
				{
					ddlMailFormatID.SelectedIndex = -1;
					ddlMailFormatID.Items.FindByValue("2").Selected = true;
					FindControl("rowMailFormatID").Visible = false;
				}
			}
		}


		/// <summary>
		/// Page.IsValid reflects the validators enabled by setObligatoryFields and the e-mail
		/// format check set in Labelling.
		/// </summary>
		protected void butSave_Click(object  sender, EventArgs e)
		{
			if (Page.IsValid)
			{
				// A result of "0" means no contact has this e-mail; any other value is the
				// existing contact's id.
				string ContactID = Address.GetContactID(txbEmail.Text);

				if (ContactID == "0")		// not already in adressdirectory
				{
					// new contact
					setContact();
					Contact.Save();
					// Search runs after Save, and Contact.ContactID is read right after it by
					// saveCategories and the hidden field.
					Contact.Search();

					// write chosen Topics
					PublicCategories.saveCategories(CatTopicID,Contact.ContactID);
					BuildEmail("user_reg_mail", false);
				}
				else
				{
					// user exists already
					Contact.Load(ContactID);
					// For status "3", categories are written only when CheckUserCategoriesOptIn
					// agrees. No registration mail is sent here, only the two info mails below.
					if (Contact.ContactStatus == "3") 	// user doublette
					{
						// write chosen Topics for the existing user

						if (Address.CheckUserCategoriesOptIn(Contact.Email,CatTopicID))
						{
							PublicCategories.saveCategories(CatTopicID,Contact.ContactID);
						}
					}
					else
					{
						// && binds tighter than ||, so this reads (status "9" and at least 90 days
						// since Status_Change_Date) or status "10". Example: status "9" changed 30
						// days ago takes the else branch.
						if (Contact.ContactStatus == "9" && DateTime.Now.Subtract(Contact.Status_Change_Date).TotalDays >= 90 || Contact.ContactStatus == "10")		// user has unsubscribed before and time has passed OR in seminar registration
						{
							//set existing user to duplicate status (200) and overwrite old user with new parameters
							Contact.ContactStatus = "200";
							// The old record is saved with status "200", then a fresh Contact is
							// filled from the form and saved. From here on, Contact refers to the
							// new record for the mails.
							Contact.Save();
							Contact = new Renmenex.Contact.Contact();
							setContact();
							Contact.Save();
							Contact.Search();
						}
						else		// user does exist but has been changed to opt-in
						{
							// update user
							Contact.ContactStatus = "3";
							if (Address.GetOptInMode(VisibleForm) == "2")
							{
								Contact.ContactStatus = "2";
							}
							if (Address.GetOptInMode(VisibleForm) == "3")
							{
								Contact.ContactStatus = "2";
							}
							Contact.Update();
						}
						// The registration mail goes out in both non-"3" branches; neither branch
						// writes categories.
						BuildEmail("user_reg_mail", false);
					}
				}
				// The info mail for this form goes to the contact after every valid save,
				// whichever branch ran.
				BuildEmail("user_info_mail_" + VisibleForm.ToString(), false);
				// The second call sends the same mail to AdditionalToEmail with AdditionalText
				// placed first. Afterwards the contact id is written into the page's hidden input
				// "ContactID"; if that input is missing, the cast or assignment throws after the
				// mails have been sent.
				BuildEmail("user_info_mail_" + VisibleForm.ToString(), true);

				((HtmlInputHidden) 
					Page.FindControl("ContactID")).Value = Contact.ContactID;
			}
		}


		/// <summary>
		/// SendMessage is a shared field, so each property is assigned again on every call to avoid
		/// carrying values from the previous mail.
		/// </summary>
		private void BuildEmail(string LoadLabellingName, bool AdditionalText)
		{
			CULabelling.LoadByName(LoadLabellingName);

			SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
			SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
			SendMessage.Recipient = Contact.Email;
			SendMessage.RecipientAlias = "";
			SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;
			string EmailText = CULabelling.Fields["Text"].Plaintext;

			if (AdditionalText)
			{
				// In the additional mode, the recipient is switched from the contact to the
				// configured address.
				SendMessage.Recipient = CULabelling.Fields["AdditionalToEmail"].Plaintext;
				EmailText = CULabelling.Fields["AdditionalText"].Plaintext + EmailText;
			}

			string SiteURL = Request.Url.ToString();
			int cut = SiteURL.IndexOf(".aspx");
			// This cuts the URL two characters before ".aspx". For a URL ending in "/ab.aspx?q=1",
			// the result ends at the slash. If ".aspx" is missing, IndexOf gives -1, and
			// Substring(0, -3) throws ArgumentOutOfRangeException.
			SiteURL = SiteURL.Substring(0,cut-2) ;



			SendMessage.Body = Address.ReplaceContact(Contact, EmailText,SiteURL, "");
			SendMessage.Send();
		}


		/// <summary>
		/// Copies every form control into Contact, including hidden ones. SelectedItem is null for
		/// a list with no items, and reading Value then throws, so every list must have been bound.
		/// </summary>
		private void setContact()
		{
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
			// Status "3" by default; opt-in modes "2" and "3" both give status "2".
			Contact.ContactStatus = "3";
			if (Address.GetOptInMode(Convert.ToInt32(VisibleForm)) == "2")
			{
				Contact.ContactStatus = "2";
			}
			if (Address.GetOptInMode(Convert.ToInt32(VisibleForm)) == "3")
			{
				Contact.ContactStatus = "2";
			}
			// A generated password is used unless the visitor typed one.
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
			Contact.IP = Request.UserHostAddress;
			
		}


		/// <summary>
		/// Binds each list to a Renmenex.Contact collection built for MaskLanguage. It runs only on
		/// the first request, and before setHiddenFields selects the language and mail-format
		/// items.
		/// </summary>
		private void InitLists()
		{
			CULanguages.Load(0);
			ddlLanguageID.DataSource = CULanguages;
			ddlLanguageID.DataBind();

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

			ddlSupplement1.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false, 1);
			ddlSupplement1.DataBind();

			ddlSupplement2.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false, 2);
			ddlSupplement2.DataBind();

			ddlSupplement3.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false, 3);
			ddlSupplement3.DataBind();

			ddlSupplement4.DataSource = new Renmenex.Contact.Supplements(MaskLanguage, false, 4);
			ddlSupplement4.DataBind();
		}


		#region Web Form Designer generated code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: This call is required by the ASP.NET Web Form Designer.
			//
			InitializeComponent();
			// InitializeComponent is empty, so this override only hands control to the base
			// OnInit.
			base.OnInit(e);
		}
		
		/// <summary>
		///		Required method for Designer support - do not modify
		///		the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{    
		}
		#endregion
		
	

/// <summary>
/// Merges the posted checkboxes into CatTopicID and languageCheckedList. Example: CatTopicID ""
/// becomes "," after both checks, and a non-empty posted field "12_x" turns it into ",12," with
/// languageCheckedList["12"] holding that posted value.
/// </summary>
void GetCheckedValue()
{
// Splitting "[12_x][15_y]" on ']' with empty entries dropped gives "[12_x" and "[15_y".
string[] categories= LangFormName.Split("]".ToCharArray(),StringSplitOptions.RemoveEmptyEntries);
if(!CatTopicID.EndsWith(","))CatTopicID = CatTopicID + ",";
if(!CatTopicID.StartsWith(","))CatTopicID = "," + CatTopicID;

foreach(string s in categories)
{
string n = s.Replace("[","");
string CategorieChecked = Utility.GetFormRequest(n,"");
// cat[0] is the text before the first underscore, or the whole name if there is none; it serves as
// the category id.
string[] cat = n.Split(new char[]{'_'});

if(CategorieChecked != string.Empty)
{
if((CatTopicID.IndexOf("," + cat[0] + ",") < 0))CatTopicID = CatTopicID +  cat[0] + ",";
// An id seen again keeps only the latest non-empty posted value.
if(languageCheckedList.ContainsKey(cat[0]))languageCheckedList.Remove(cat[0]);
languageCheckedList.Add(cat[0],CategorieChecked);
}
else
{
// An unchecked field removes its id from CatTopicID unless another field of the same category was
// already recorded. This depends on order: a later checked field re-adds the id.
if(!(CatTopicID.IndexOf("," + cat[0] + ",") < 0) && !languageCheckedList.ContainsKey(cat[0]))CatTopicID = CatTopicID.Replace("," + cat[0] + ",",",");
}



}



}
	}
}
