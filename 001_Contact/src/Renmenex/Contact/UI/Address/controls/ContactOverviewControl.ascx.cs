/*
 * Shows one contact read-only and saves it back, in a user control that reads the public fields
 * Contact, ContactID and FormId without assigning them. On the first request Page_Load picks the
 * UI language, fieldLoad shows or hides rows and panels from the form-field settings, fillFields
 * binds each lookup dropdown, and fillContactFields copies the Contact into labels, replacing
 * dropdowns with a Label of the chosen text. A lookup id missing in the UI language is retried in
 * the contact's language. savefields blocks duplicate emails, saves, files new contacts under pool
 * topics, links relations, then clears or redirects; addlblContactID carries the id across
 * postbacks.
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
using System.Text;
using System.Globalization;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact.UI.Address.controls
{
	/// <summary>
	/// Each form field has up to three controls: a row container named "row" plus the field name, a
	/// Literal caption named "lbl" plus the field name, and a value control. setVisibleFields finds
	/// the first two by that naming pattern, so a new field's row and caption IDs must follow it
	/// exactly, or its visibility and caption are never set.
	/// </summary>
	public class ContactOverviewControl : System.Web.UI.UserControl
	{
		/// <summary>
		/// The contact being shown and saved. Nothing in this class assigns it, so it must be set
		/// before Page_Load; fillContactFields, LoadContact, the grid methods and savefields all
		/// read it.
		/// </summary>
		public Renmenex.Contact.Contact Contact;
		protected Renmenex.Contact.Labelling LocRM;
        /// <summary>
        /// Created for every instance of the control.
        /// </summary>
        private Renmenex.Contact.Address AddressClass = new Renmenex.Contact.Address();
		protected Renmenex.Contact.Formfield Formfield;
		/// <summary>
		/// Passed to Formfield.VisibleFields in fieldLoad to pick which rows and panels are shown.
		/// </summary>
		public int FormId; 
		protected System.Web.UI.WebControls.HyperLink bag_interests;
		protected System.Web.UI.HtmlControls.HtmlForm company;
		/// <summary>
		/// Holds the result of the duplicate-email search first, and in savefields is then replaced
		/// by Contact.Search(), whose first row supplies the id for relations and redirects.
		/// </summary>
		protected System.Data.DataSet DSSearch; 
		protected System.Data.DataSet DSSearch2; 
		protected System.Data.DataSet DSVisibleFields;
		protected System.Data.DataSet DSObligatoryFields;
		protected System.Data.DataSet DSSearchControl;
		protected System.Web.UI.WebControls.ImageButton ImageButton1;
				
		protected System.Web.UI.HtmlControls.HtmlGenericControl tblPerson;
		protected System.Web.UI.HtmlControls.HtmlGenericControl tblEmployee;

		private Renmenex.ContentUpdate.User LoginUser = new Renmenex.ContentUpdate.User();
		private string searchField = "";
		/// <summary>
		/// Language id for labels and lookup lists; stays 0 when the identity lookup in Page_Load
		/// throws.
		/// </summary>
		protected int MaskLanguage;
		/// <summary>
		/// Relation ids that savefields tests against the empty string. These fields are not set by
		/// this class, so each request starts with them null.
		/// </summary>
		protected string parentID;
		protected string childID;
		protected string relationID;
		protected string relationFlag;
		/// <summary>
		/// True only when the email check in savefields allows the save.
		/// </summary>
		protected bool saveFlag;
		/// <summary>
		/// HTML fragment built in savefields after a save in mode "1", linking back to the saved
		/// contact; the surname, first name or company text in it is HTML-encoded.
		/// </summary>
		protected string editLink;
		/// <summary>
		/// Link markup built in fillContactFields and emptied when the address is empty. The
		/// address is attribute-encoded before it is placed in the href.
		/// </summary>
		protected string mailto;
		protected string webto;
		protected string bagContact;
		/// <summary>
		/// A non-empty value makes Page_Load call LoadContact on the first request; the value
		/// itself is not passed on to the contact, which comes from the Contact field.
		/// </summary>
		public string ContactID;
		protected string CopyToClipBoard;    
		protected System.Web.UI.HtmlControls.HtmlGenericControl addrowComment;
		protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID5;
        protected System.Web.UI.HtmlControls.HtmlSelect plzselect;
        /// <summary>
        /// Client-side ids of the postal code and city labels, captured on each request so the
        /// markup and the PLZLookup script can address those elements.
        /// </summary>
        public string PlzFieldID;
        public string CityFieldID;
        protected Renmenex.Labelling.Labelling CULabelling;
        protected string FormType;

        protected System.Web.UI.HtmlControls.HtmlGenericControl pnlPersonal;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tlPersonal;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lstPersonal;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCompany;
        protected System.Web.UI.WebControls.Literal lblCompany;
        protected System.Web.UI.WebControls.Label txbCompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSalutationID;
        protected System.Web.UI.WebControls.Literal lblSalutationID;
        protected System.Web.UI.WebControls.DropDownList ddlSalutationID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSalutationLongID;
        protected System.Web.UI.WebControls.Literal lblSalutationLongID;
        protected System.Web.UI.WebControls.DropDownList ddlSalutationLongID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowTitleID;
        protected System.Web.UI.WebControls.Literal lblTitleID;
        protected System.Web.UI.WebControls.DropDownList ddlTitleID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSurName;
        protected System.Web.UI.WebControls.Literal lblSurName;
        protected System.Web.UI.WebControls.Label txbSurName;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowFirstName;
        protected System.Web.UI.WebControls.Literal lblFirstName;
        protected System.Web.UI.WebControls.Label txbFirstName;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrMiddleName;
        protected System.Web.UI.WebControls.Literal lbladrMiddleName;
        protected System.Web.UI.WebControls.Label txbadrMiddleName;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPositionID;
        protected System.Web.UI.WebControls.Literal lblPositionID;
        protected System.Web.UI.WebControls.DropDownList ddlPositionID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrJob_position;
        protected System.Web.UI.WebControls.Literal lbladrJob_position;
        protected System.Web.UI.WebControls.Label txbadrJob_position;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowJobID;
        protected System.Web.UI.WebControls.Literal lbljobID;
        protected System.Web.UI.WebControls.DropDownList ddlJobID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrJob;
        protected System.Web.UI.WebControls.Literal lbladrJob;
        protected System.Web.UI.WebControls.Label txbadrJob;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowBranchID;
        protected System.Web.UI.WebControls.Literal lblBranchID;
        protected System.Web.UI.WebControls.DropDownList ddlBranchID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrBranch;
        protected System.Web.UI.WebControls.Literal lbladrBranch;
        protected System.Web.UI.WebControls.Label txbadrBranch;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowEmployeeID;
        protected System.Web.UI.WebControls.Literal lblEmployeeID;
        protected System.Web.UI.WebControls.DropDownList ddlEmployeeID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrEmployee;
        protected System.Web.UI.WebControls.Literal lbladrEmployee;
        protected System.Web.UI.WebControls.Label txbadrEmployee;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowDepartementID;
        protected System.Web.UI.WebControls.Literal lblDepartementID;
        protected System.Web.UI.WebControls.DropDownList ddlDepartementID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDepartement;
        protected System.Web.UI.WebControls.Literal lbladrDepartement;
        protected System.Web.UI.WebControls.Label txbadrDepartement;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowDateOfBirth;
        protected System.Web.UI.WebControls.Literal lblDateOfBirth;
        protected System.Web.UI.WebControls.Label txbDateOfBirth;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCompanyFormation;
        protected System.Web.UI.WebControls.Literal lblCompanyFormation;
        protected System.Web.UI.WebControls.Label txbCompanyFormation;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSexID;
        protected System.Web.UI.WebControls.Literal lblSexID;
        protected System.Web.UI.WebControls.DropDownList ddlSexID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMaritalStatusID;
        protected System.Web.UI.WebControls.Literal lblMaritalStatusID;
        protected System.Web.UI.WebControls.DropDownList ddlMaritalStatusID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowInvestorTypeID;
        protected System.Web.UI.WebControls.Literal lblInvestorTypeID;
        protected System.Web.UI.WebControls.DropDownList ddlInvestorType;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrInvestorType;
        protected System.Web.UI.WebControls.Literal lbladrInvestorType;
        protected System.Web.UI.WebControls.Label txbadrInvestorType;
        protected System.Web.UI.HtmlControls.HtmlGenericControl pnlAddress;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tlAddress;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lstAddress;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowAddress1;
        protected System.Web.UI.WebControls.Literal lblAddress1;
        protected System.Web.UI.WebControls.Label txbAddress1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowAddress2;
        protected System.Web.UI.WebControls.Literal lblAddress2;
        protected System.Web.UI.WebControls.Label txbAddress2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPostBox;
        protected System.Web.UI.WebControls.Literal lblPostBox;
        protected System.Web.UI.WebControls.Label txbPostBox;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCountryCode;
        protected System.Web.UI.WebControls.Literal lblCountryCode;
        protected System.Web.UI.WebControls.DropDownList ddlCountryCode;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPostalCode;
        protected System.Web.UI.WebControls.Literal lblPostalCode;
        protected System.Web.UI.WebControls.Label txbPostalCode;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowCity;
        protected System.Web.UI.WebControls.Literal lblCity;
        protected System.Web.UI.WebControls.Label txbCity;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowRegion;
        protected System.Web.UI.WebControls.Literal lblRegion;
        protected System.Web.UI.WebControls.Label txbRegion;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrRegionID;
        protected System.Web.UI.WebControls.Literal lbladrRegionID;
        protected System.Web.UI.WebControls.DropDownList ddladrRegionID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDistrict;
        protected System.Web.UI.WebControls.Literal lbladrDistrict;
        protected System.Web.UI.WebControls.Label txbadrDistrict;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrDistrictID;
        protected System.Web.UI.WebControls.Literal lbladrDistrictID;
        protected System.Web.UI.WebControls.DropDownList ddladrDistrictID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl pnlContact;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tlContact;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lstContact;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPhone;
        protected System.Web.UI.WebControls.Literal lblPhone;
        protected System.Web.UI.WebControls.Label txbPhone;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPhoneCompany;
        protected System.Web.UI.WebControls.Literal lblPhoneCompany;
        protected System.Web.UI.WebControls.Label txbPhoneCompany;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone3;
        protected System.Web.UI.WebControls.Literal lbladrPhone3;
        protected System.Web.UI.WebControls.Label txbadrPhone3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone4;
        protected System.Web.UI.WebControls.Literal lbladrPhone4;
        protected System.Web.UI.WebControls.Label txbadrPhone4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrPhone5;
        protected System.Web.UI.WebControls.Literal lbladrPhone5;
        protected System.Web.UI.WebControls.Label txbadrPhone5;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMobile;
        protected System.Web.UI.WebControls.Literal lblMobile;
        protected System.Web.UI.WebControls.Label txbMobile;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowFax;
        protected System.Web.UI.WebControls.Literal lblFax;
        protected System.Web.UI.WebControls.Label txbFax;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowEmail;
        protected System.Web.UI.WebControls.Literal lblEmail;
        protected System.Web.UI.WebControls.Label txbEmail;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrEmail2;
        protected System.Web.UI.WebControls.Literal lbladrEmail2;
        protected System.Web.UI.WebControls.Label txbadrEmail2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowWeb;
        protected System.Web.UI.WebControls.Literal lblWeb;
        protected System.Web.UI.WebControls.Label txbWeb;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrWeb2;
        protected System.Web.UI.WebControls.Literal lbladrWeb2;
        protected System.Web.UI.WebControls.Label txbadrWeb2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl pnlInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl tlInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl lstInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowContactID;
        protected System.Web.UI.WebControls.Literal lblContactID;
        /// <summary>
        /// Besides showing the id, this label's text is the state savefields relies on: a Label's
        /// changed Text is kept in view state, so after a postback an empty text means a new
        /// contact and a non-empty one names the contact being edited.
        /// </summary>
        protected System.Web.UI.WebControls.Label addlblContactID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPassword;
        protected System.Web.UI.WebControls.Literal lblPassword;
        protected System.Web.UI.WebControls.Label txbPassword;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowUsername;
        protected System.Web.UI.WebControls.Literal lblUsername;
        protected System.Web.UI.WebControls.Label txbUsername;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowLanguageID;
        protected System.Web.UI.WebControls.Literal lblLanguageID;
        protected System.Web.UI.WebControls.DropDownList ddlLanguageID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowMailFormatID;
        protected System.Web.UI.WebControls.Literal lblMailFormatID;
        protected System.Web.UI.WebControls.DropDownList ddlMailFormatID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowContactStatus;
        protected System.Web.UI.WebControls.Literal lblContactStatus;
        protected System.Web.UI.WebControls.DropDownList ddlContactStatus;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowBounceCounter;
        protected System.Web.UI.WebControls.Literal lblBounceCounter;
        protected System.Web.UI.WebControls.Label addlblBounceCounter;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowLastUserID;
        protected System.Web.UI.WebControls.Literal lblLastUserID;
        protected System.Web.UI.WebControls.Label addlblLastUserID;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSubscriberDate;
        protected System.Web.UI.WebControls.Literal lblSubscriberDate;
        protected System.Web.UI.WebControls.Label addlblSubscriberDate;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowLastUserDate;
        protected System.Web.UI.WebControls.Literal lblLastUserDate;
        protected System.Web.UI.WebControls.Label addlblLastUserDate;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowSource;
        protected System.Web.UI.WebControls.Literal lblSource;
        protected System.Web.UI.WebControls.Label addlblSource;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowTestRecipient;
        protected System.Web.UI.WebControls.Literal lblTestRecipient;
        protected System.Web.UI.WebControls.CheckBox ckbTestRecipient;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowPartner;
        protected System.Web.UI.WebControls.Literal lblPartner;
        protected System.Web.UI.WebControls.CheckBox chbPartner;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement1;
        protected System.Web.UI.WebControls.Literal lbladrSupplement1;
        protected System.Web.UI.WebControls.Label txbadrSupplement1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement2;
        protected System.Web.UI.WebControls.Literal lbladrSupplement2;
        protected System.Web.UI.WebControls.Label txbadrSupplement2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement3;
        protected System.Web.UI.WebControls.Literal lbladrSupplement3;
        protected System.Web.UI.WebControls.Label txbadrSupplement3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement4;
        protected System.Web.UI.WebControls.Literal lbladrSupplement4;
        protected System.Web.UI.WebControls.Label txbadrSupplement4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplement5;
        protected System.Web.UI.WebControls.Literal lbladrSupplement5;
        protected System.Web.UI.WebControls.Label txbadrSupplement5;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID1;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID1;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID2;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID2;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID3;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID3;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID3;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowadrSupplementID4;
        protected System.Web.UI.WebControls.Literal lbladrSupplementID4;
        protected System.Web.UI.WebControls.DropDownList ddladrSupplementID4;
        protected System.Web.UI.HtmlControls.HtmlGenericControl rowComment;
        protected System.Web.UI.WebControls.Literal lblComment;
        protected System.Web.UI.WebControls.Label txbComment;
		
		/// <summary>
		/// Runs on every request, but only the language and label objects are built on a postback;
		/// field contents, dropdown items and attributes set on the first request come back from
		/// view state.
		/// </summary>
		protected void Page_Load(object sender, System.EventArgs e)
		{
            Trace.Write("Punkt1");
			MaskLanguage = 0;

			// Any exception from the identity lookup is swallowed, leaving MaskLanguage at 0 for
			// all later lookups.
			try 
			{
				MaskLanguage=Renmenex.ContentUpdate.Identity.UILanguageId;
			} 
			catch  {}

            // Two label sources exist: CULabelling supplies the clipboard caption, LocRM supplies
            // the panel titles and field captions and takes the language id as a string.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
			Trace.Write("Punkt3");

			LocRM = new Renmenex.Contact.Labelling(MaskLanguage.ToString());
			bagContact = LocRM.GetString("contact");
            CopyToClipBoard = CULabelling.getString("ClipBoardCopyLabel");
            
            Formfield = new Formfield();

            // Client ids are read each time because these public fields are plain fields and are
            // not persisted across requests.
            PlzFieldID = txbPostalCode.ClientID;
            CityFieldID = txbCity.ClientID;

            Trace.Write("Punkt4");
			Trace.Write("Punkt5");
			// Everything below fills the form once; repeating it on a postback would rebind the
			// dropdowns and discard the values posted back.
			if (!this.Page.IsPostBack)
			{
                Labelling();
				Trace.Write("Punkt2");

                // A "ct" value in the query string wins; otherwise the AddressType setting is
                // read. The "1" assigned first is overwritten by the setting right after.
                if (Request.QueryString["ct"] != null && Request.QueryString["ct"] != "")
                {
                    FormType = Request.QueryString["ct"];
                }
                else
                {
                    FormType = "1";
                    FormType = DB.GetScalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = N'AddressType'").ToString();
                }
				
                // Both labels call PLZLookup with their own client id when changed. Attributes of
                // web controls are kept in view state, so adding them once on the first request is
                // enough.
                txbPostalCode.Attributes.Add("onchange", "PLZLookup('" + txbPostalCode.ClientID + "')");
                txbCity.Attributes.Add("onchange", "PLZLookup('" + txbCity.ClientID + "')");

                // The order matters: fieldLoad must run before fillFields and LoadContact so
                // captions and visibility are set, and fillFields must bind the lists before
                // LoadContact selects values in them.
                relationID = "";
				fieldLoad();
				fillFields();
				
				// After LoadContact has already bound a grid, this picks again with a different
				// test. For ContactTypeID "1" LoadContact picks the employer grid and this line
				// the employee grid; for "2" it is the other way round; for any other type both
				// pick the employee grid.
				if (ContactID != "")
				{
					LoadContact(ContactID);
					if (Contact.ContactTypeID != "2")
						BoundEmployeeGrid();
					else
						BoundEmployerGrid();
				}

			Trace.Write("");
			}
		}
		
		/// <summary>
		/// Sets the four panel titles from LocRM using the keys pnlPerson, pnlAddress, pnlContact
		/// and pnlInfo.
		/// </summary>
		private void Labelling()
		{
			tlPersonal.InnerText = LocRM.GetString("pnlPerson");
			tlAddress.InnerText = LocRM.GetString("pnlAddress");
			tlContact.InnerText = LocRM.GetString("pnlContact");
			tlInfo.InnerText = LocRM.GetString("pnlInfo");			
		}

		/// <summary>
		/// Binds every lookup dropdown in MaskLanguage with showAll false, so fillContactFields can
		/// first try each stored id against the UI-language list before falling back to the
		/// contact's language.
		/// </summary>
		private void fillFields()
		{
			FillDdlCountry(false,MaskLanguage);			
			// Changing the country calls the client function __HidePlzSelect.
			ddlCountryCode.Attributes.Add("onchange", "JavaScript:__HidePlzSelect()");
			Renmenex.ContentUpdate.Languages langs = new Languages();
			langs.Load(0);
			ddlLanguageID.DataSource = langs;
			ddlLanguageID.DataBind();			
			FillDdlSalutation(false,MaskLanguage);
			FillDdlSalutationLong(false,MaskLanguage);
			// The long-salutation list toggles between the DropDown and DropDownWide CSS classes:
			// wide while the mouse is down, normal again on change or blur.
			ddlSalutationLongID.Attributes.Add("onchange", "this.className='DropDown';");
			ddlSalutationLongID.Attributes.Add("onmousedown", "this.className='DropDownWide';");
			ddlSalutationLongID.Attributes.Add("onblur", "this.className='DropDown';");

			
			FillDdlTitle(false,MaskLanguage);
			FillDdlPosition(false,MaskLanguage);
			FillDdlJob(false,MaskLanguage);
			FillDdlBranch(false,MaskLanguage);
            // Employee numbers and mail formats are bound directly to collection objects rather
            // than through a FillDdl method, so they have no language argument.
            ddlEmployeeID.DataSource = new EmployeeNumbers();
            ddlEmployeeID.DataBind();

            FillDdlDepartment(false,MaskLanguage);
			FillDdlSex(false,MaskLanguage);
			FillDdlMarialStatus(false,MaskLanguage);
			ddlMailFormatID.DataSource = new MailFormats(false);
			ddlMailFormatID.DataBind();
			FillDdlContactStatus(MaskLanguage);
			FillDdlRegion(false,MaskLanguage);
			FillDdlDistrict(false,MaskLanguage);
			// Each call fills one of the four supplement dropdowns, chosen by the last argument.
			FillDdlSupplementId(MaskLanguage,false,1);
			FillDdlSupplementId(MaskLanguage,false,2);
			FillDdlSupplementId(MaskLanguage,false,3);
			FillDdlSupplementId(MaskLanguage,false,4);
            // Starts the contact status list on its third item, index 2; clearContent restores the
            // same default.
            ddlContactStatus.SelectedIndex = 2;
            // LoadInvestorType is the only list filled by a direct SQL query, through
            // fillDropDownFields.
            LoadInvestorType(MaskLanguage);
		}

        /// <summary>
        /// Binds a dropdown straight from a SqlDataReader. The query must name its columns id and
        /// text, since those are the value and text fields set here.
        /// </summary>
        private void fillDropDownFields(DropDownList ddl, string sqlString)
        {
            SqlDataReader dr = SqlHelper.ExecuteReader(Renmenex.Contact.DB.Connection, CommandType.Text, sqlString);
            ddl.DataSource = dr;
            ddl.DataTextField = "text";
            ddl.DataValueField = "id";
            ddl.DataBind();
            // The reader is closed only after DataBind has copied every row into the list items.
            dr.Close();
        }

        /// <summary>
        /// Lists active investor types for one language, sorted by name, and makes sure the list
        /// can show an empty choice.
        /// </summary>
        private void LoadInvestorType(int language_id)
        {
            ddlInvestorType.Items.Clear();
            // language_id is an int, so string.Format writes only digits into the WHERE clause.
            string sqlStr = string.Format(@"Select InvestorType_Id as id, LTRIM(Rtrim(InvestorType)) as text 
                                        From NL_InvestorType 
                                        Where status = 1 AND fk_language_id = {0}
                                        Order By InvestorType ASC",language_id);

            fillDropDownFields(ddlInvestorType, sqlStr);
            
            // An empty result still gets one blank item with value "0", so the list is never left
            // without items.
            if (this.ddlInvestorType.Items.Count == 0)
                this.ddlInvestorType.Items.Insert(0, new ListItem("", "0"));
            else
            {
                // A blank "0" item is put on top unless an item with value "0" or empty text
                // already exists. Example: types 3 and 5 come back, neither matches, so the list
                // becomes blank, 3, 5.
                if (this.ddlInvestorType.Items.FindByValue("0") == null && this.ddlInvestorType.Items.FindByText("") == null)
                    this.ddlInvestorType.Items.Insert(0, new ListItem("", "0"));
            }
        }

		/// <summary>
		/// Copies the Contact into the form. Text values are HTML-encoded into Labels; each lookup
		/// id goes through SetAndCheckSelectedValue or SetSelectedValue, which hide the dropdown
		/// and show the chosen text as an appended Label. Nothing is written when the contact id is
		/// empty.
		/// </summary>
		private void fillContactFields()
		{
			
			if (Contact.ContactID != "")
			{
                // The contact's language is used as the fallback list language below; an empty
                // LanguageID becomes -1, and any other value must be numeric or Convert.ToInt32
                // throws.
                int langId = Contact.LanguageID.Equals("") ? -1 : Convert.ToInt32(Contact.LanguageID);

                // Every lookup field repeats this pattern. Id "0" hides the dropdown and adds no
                // label. Otherwise the id is sought in the UI-language list; on a miss the list is
                // rebound in the contact's language and sought again, and a hit there disables the
                // dropdown. On a second miss the list is rebound in the UI language with no
                // selection, leaving neither dropdown nor label visible.
                if (Contact.SalutationID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlSalutationID, Contact.SalutationID))
                    {
                        // Only a SetAndCheckSelectedValue call that finds the value appends a
                        // label, so the field shows at most one label.
                        FillDdlSalutation(false, langId);
                        // Example: UI language 1, contact language 2, and salutation id 7 exists
                        // only in the language 2 list. The first check misses, the list is rebound
                        // for language 2, this check matches, and a Label with the language 2 text
                        // is appended.
                        if (SetAndCheckSelectedValue(ddlSalutationID, Contact.SalutationID))
                        {
                            ddlSalutationID.Enabled = false;
                        }
                        else
                        {
                            FillDdlSalutation(false, MaskLanguage);
                            // Only the salutation fallback adds a blank "0" item on top; the other
                            // lookup fields just clear their selection.
                            ddlSalutationID.Items.Insert(0, new ListItem("", "0"));
                            ddlSalutationID.SelectedIndex = -1;
                        }
                    }

                }
                else
                {
                    // Only the dropdown is hidden; the row and caption stay visible with no value
                    // in them.
                    ddlSalutationID.Visible = false;
                }
                // Long salutation, employee number, investor type, language and mail format use
                // SetSelectedValue, which appends a Label even when the id is not found in the
                // list.
                SetSelectedValue(ddlSalutationLongID, Contact.SalutationLongID);
                if (Contact.TitleID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlTitleID, Contact.TitleID))
                    {
                        FillDdlTitle(false, langId);
                        if (SetAndCheckSelectedValue(ddlTitleID, Contact.TitleID))
                        {
                            ddlTitleID.Enabled = false;
                        }
                        else
                        {
                            FillDdlTitle(false, MaskLanguage);
                            ddlTitleID.SelectedIndex = -1;

                        }
                    }
                }
                else
                {
                    ddlTitleID.Visible = false;
                }

				// HtmlEncode turns characters such as < and & into entities, so stored text is
				// shown as text rather than read as markup.
				txbSurName.Text = HttpUtility.HtmlEncode(Contact.SurName);
				txbFirstName.Text = HttpUtility.HtmlEncode(Contact.FirstName);
				txbadrMiddleName.Text = HttpUtility.HtmlEncode(Contact.Middlename);                
				txbCompany.Text = HttpUtility.HtmlEncode(Contact.Company);

                if (Contact.PositionID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlPositionID, Contact.PositionID))
                    {
                        FillDdlPosition(false, langId);
                        if (SetAndCheckSelectedValue(ddlPositionID, Contact.PositionID))
                        {
                            ddlPositionID.Enabled = false;
                        }
                        else
                        {
                            FillDdlPosition(false, MaskLanguage);
                            ddlPositionID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlPositionID.Visible = false;
                }

				txbadrJob_position.Text = HttpUtility.HtmlEncode(Contact.JobPosition);
                if (Contact.JobID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlJobID, Contact.JobID))
                    {
                        FillDdlJob(false, langId);
                        if (SetAndCheckSelectedValue(ddlJobID, Contact.JobID))
                        {
                            ddlJobID.Enabled = false;
                        }
                        else
                        {
                            FillDdlJob(false, MaskLanguage);
                            ddlJobID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlJobID.Visible = false;
                }

				txbadrJob.Text = HttpUtility.HtmlEncode(Contact.Job);
                if (Contact.BranchID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlBranchID, Contact.BranchID))
                    {
                        FillDdlBranch(false, langId);
                        if (SetAndCheckSelectedValue(ddlBranchID, Contact.BranchID))
                        {
                            ddlBranchID.Enabled = false;
                        }
                        else
                        {
                            FillDdlBranch(false, MaskLanguage);
                            ddlBranchID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlBranchID.Visible = false;
                }

				txbadrBranch.Text = HttpUtility.HtmlEncode(Contact.Branch);
                // When the employee id is not in the list, the appended Label shows whatever item
                // the dropdown already had selected; a DropDownList with items reports its first
                // item when none is chosen.
                SetSelectedValue(ddlEmployeeID, Contact.EmployeeID);
				txbadrEmployee.Text = HttpUtility.HtmlEncode(Contact.Employee);
                if (Contact.DepartementID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlDepartementID, Contact.DepartementID))
                    {
                        FillDdlDepartment(false, langId);
                        if (SetAndCheckSelectedValue(ddlDepartementID, Contact.DepartementID))
                        {
                            ddlDepartementID.Enabled = false;
                        }
                        else
                        {
                            FillDdlDepartment(false, MaskLanguage);
                            ddlDepartementID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlDepartementID.Visible = false;
                }

				txbadrDepartement.Text = HttpUtility.HtmlEncode(Contact.Departement);
                
				// The format comes from the setting named DafeOfBirthFormat, spelled as it appears
				// here.
				string dateFormat = Renmenex.ContentUpdate.Utility.GetSettingValue("DafeOfBirthFormat");

				DateTime dt = DateTime.Now;                                

				// Parsing uses the invariant culture and the configured pattern exactly, so a
				// stored value with a different layout falls through to the raw text branch.
				if (!string.IsNullOrEmpty(dateFormat) && DateTime.TryParseExact(Contact.DateOfBirth, dateFormat, CultureInfo.InvariantCulture, DateTimeStyles.None, out dt))
				{                    
					// A parsed date is shown as the short date of the current culture. Example:
					// format yyyyMMdd and stored 19800315 give 3/15/1980 under en-US and
					// 15.03.1980 under de-DE.
					txbDateOfBirth.Text = dt.ToString("d");
				}
				else
				{
					// An empty format setting or an unparseable value shows the stored text
					// unchanged apart from HTML encoding.
					txbDateOfBirth.Text = HttpUtility.HtmlEncode(Contact.DateOfBirth);
				}		

				txbCompanyFormation.Text = HttpUtility.HtmlEncode(Contact.CompanyFormation);
                if (Contact.SexID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlSexID, Contact.SexID))
                    {
                        FillDdlSex(false, langId);
                        if (SetAndCheckSelectedValue(ddlSexID, Contact.SexID))
                        {
                            ddlSexID.Enabled = false;
                        }
                        else
                        {
                            FillDdlSex(false, MaskLanguage);
                            ddlSexID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlSexID.Visible = false;
                }

                if (Contact.MaritalStatusID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlMaritalStatusID, Contact.MaritalStatusID))
                    {
                        FillDdlMarialStatus(false, langId);
                        if (SetAndCheckSelectedValue(ddlMaritalStatusID, Contact.MaritalStatusID))
                        {
                            ddlMaritalStatusID.Enabled = false;
                        }
                        else
                        {
                            FillDdlMarialStatus(false, MaskLanguage);
                            ddlMaritalStatusID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlMaritalStatusID.Visible = false;
                }

                // The investor type id and the free-text investor type are both shown, one as a
                // selected list item and one as text.
                SetSelectedValue(ddlInvestorType, Contact.InvestorTypeID);
                txbadrInvestorType.Text = HttpUtility.HtmlEncode(Contact.InvestorType);

				txbAddress1.Text = HttpUtility.HtmlEncode(Contact.Address1);
				txbAddress2.Text = HttpUtility.HtmlEncode(Contact.Address2);
				txbPostBox.Text = HttpUtility.HtmlEncode(Contact.PostBox);
                // The country list follows the same fallback pattern as the other lookups, with
                // CountryCode compared case-insensitively against the item values.
                if (Contact.CountryCode != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlCountryCode, Contact.CountryCode))
                    {
                        FillDdlCountry(false, langId);
                        if (SetAndCheckSelectedValue(ddlCountryCode, Contact.CountryCode))
                        {
                            ddlCountryCode.Enabled = false;
                        }
                        else
                        {
                            FillDdlCountry(false, MaskLanguage);
                            ddlCountryCode.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlCountryCode.Visible = false;
                }

				txbPostalCode.Text = HttpUtility.HtmlEncode(Contact.PostalCode);
				txbCity.Text = HttpUtility.HtmlEncode(Contact.City);
				txbRegion.Text = HttpUtility.HtmlEncode(Contact.Region);
                if (Contact.RegionID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrRegionID, Contact.RegionID))
                    {
                        FillDdlRegion(false, langId);
                        if (SetAndCheckSelectedValue(ddladrRegionID, Contact.RegionID))
                        {
                            ddladrRegionID.Enabled = false;
                        }
                        else
                        {
                            FillDdlRegion(false, MaskLanguage);
                            ddladrRegionID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddladrRegionID.Visible = false;
                }

				txbadrDistrict.Text = HttpUtility.HtmlEncode(Contact.District);
                if (Contact.DistrictID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrDistrictID, Contact.DistrictID))
                    {
                        FillDdlDistrict(false, langId);
                        if (SetAndCheckSelectedValue(ddladrDistrictID, Contact.DistrictID))
                        {
                            ddladrDistrictID.Enabled = false;
                        }
                        else
                        {
                            FillDdlDistrict(false, MaskLanguage);
                            ddladrDistrictID.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddladrDistrictID.Visible = false;
                }
				
				txbPhone.Text = HttpUtility.HtmlEncode(Contact.Phone);
				txbPhoneCompany.Text = HttpUtility.HtmlEncode(Contact.PhoneCompany);
				txbadrPhone3.Text = HttpUtility.HtmlEncode(Contact.Phone3);
				txbadrPhone4.Text = HttpUtility.HtmlEncode(Contact.Phone4);
				txbadrPhone5.Text = HttpUtility.HtmlEncode(Contact.Phone5);
				txbMobile.Text = HttpUtility.HtmlEncode(Contact.Mobile);
				txbFax.Text = HttpUtility.HtmlEncode(Contact.Fax);
				txbEmail.Text = HttpUtility.HtmlEncode(Contact.Email);
				
				if (Contact.Email != "")
				{	
					// The mail icon link is emitted only for a non-empty address; the address is
					// attribute-encoded so quotes in it cannot end the href early.
					mailto = "<a href=\"mailto:" + HttpUtility.HtmlAttributeEncode(Contact.Email) + "\"><img src=\"../img/class/class11.gif\" border=\"0\"></a>";
				}
				else
				{
					mailto = "";
				}
				txbadrEmail2.Text = HttpUtility.HtmlEncode(Contact.Email2);
				txbWeb.Text = HttpUtility.HtmlEncode(Contact.Web);
				if (Contact.Web != "")
				{
					webto = "<a href=\"http://" + HttpUtility.HtmlAttributeEncode(Contact.Web) + "\" target=\"_window\"><img src=\"../img/icon/web.png\" border=\"0\"></a>";
				}
				else
				{
					webto = "";
				}
				txbadrWeb2.Text = HttpUtility.HtmlEncode(Contact.Web2);

				// This text is also what savefields reads back after a postback to tell an edit
				// from a new contact.
				addlblContactID.Text = Contact.ContactID;
				txbPassword.Text = HttpUtility.HtmlEncode(Contact.Password);
				addlblSubscriberDate.Text = Contact.SubscriberDate;

                // Language and mail format come last among the lists; both use SetSelectedValue
                // and so always append a Label once a value is present.
                SetSelectedValue(ddlLanguageID, Contact.LanguageID);
                SetSelectedValue(ddlMailFormatID, Contact.MailFormatID);
                if (Contact.ContactStatus != "0")
                {
                    if (!SetAndCheckSelectedValue(ddlContactStatus, Contact.ContactStatus))
                    {
                        FillDdlContactStatus(langId);
                        if (SetAndCheckSelectedValue(ddlContactStatus, Contact.ContactStatus))
                        {
                            ddlContactStatus.Enabled = false;
                        }
                        else
                        {
                            FillDdlContactStatus(MaskLanguage);
                            ddlContactStatus.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddlContactStatus.Visible = false;
                }

				txbComment.Text = HttpUtility.HtmlEncode(Contact.Comment);
				addlblBounceCounter.Text = Contact.BounceCounter;
				// The last editor's user name is loaded by building a second contact object from
				// LastUserID; only its Username is shown.
				addlblLastUserID.Text = HttpUtility.HtmlEncode((new  Contact(Contact.LastUserID)).Username);
				addlblLastUserDate.Text = Contact.LastUserDate;
				addlblSource.Text = HttpUtility.HtmlEncode(Contact.Source);
				// Checkbox values are copied directly, without encoding.
				ckbTestRecipient.Checked = Contact.TestRecipient;
				chbPartner.Checked = Contact.Partner;
				txbadrSupplement1.Text = HttpUtility.HtmlEncode(Contact.Supplement1);
				txbadrSupplement2.Text = HttpUtility.HtmlEncode(Contact.Supplement2);
				txbadrSupplement3.Text = HttpUtility.HtmlEncode(Contact.Supplement3);
				txbadrSupplement4.Text = HttpUtility.HtmlEncode(Contact.Supplement4);
				txbadrSupplement5.Text = HttpUtility.HtmlEncode(Contact.Supplement5);
                // The four supplement dropdowns repeat the lookup fallback pattern, with
                // FillDdlSupplementId taking the language first and the supplement number last.
                if (Contact.Supplement1ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID1, Contact.Supplement1ID))
                    {
                        FillDdlSupplementId(langId, false, 1);
                        if (SetAndCheckSelectedValue(ddladrSupplementID1, Contact.Supplement1ID))
                        {
                            ddladrSupplementID1.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 1);
                            ddladrSupplementID1.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddladrSupplementID1.Visible = false;
                }
                if (Contact.Supplement2ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID2, Contact.Supplement2ID))
                    {
                        FillDdlSupplementId(langId, false, 2);
                        if (SetAndCheckSelectedValue(ddladrSupplementID2, Contact.Supplement2ID))
                        {
                            ddladrSupplementID2.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 2);
                            ddladrSupplementID2.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddladrSupplementID2.Visible = false;
                }
                if (Contact.Supplement3ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID3, Contact.Supplement3ID))
                    {
                        FillDdlSupplementId(langId, false, 3);
                        if (SetAndCheckSelectedValue(ddladrSupplementID3, Contact.Supplement3ID))
                        {
                            ddladrSupplementID3.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 3);
                            ddladrSupplementID3.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddladrSupplementID3.Visible = false;
                }
                if (Contact.Supplement4ID != "0")
                {
                    if (!SetAndCheckSelectedValue(ddladrSupplementID4, Contact.Supplement4ID))
                    {
                        FillDdlSupplementId(langId, false, 4);
                        if (SetAndCheckSelectedValue(ddladrSupplementID4, Contact.Supplement4ID))
                        {
                            ddladrSupplementID4.Enabled = false;
                        }
                        else
                        {
                            FillDdlSupplementId(MaskLanguage, false, 4);
                            ddladrSupplementID4.SelectedIndex = -1;
                        }
                    }
                }
                else
                {
                    ddladrSupplementID4.Visible = false;
                }

				// The user name is the last field set; like the other text values it is
				// HTML-encoded.
				txbUsername.Text = HttpUtility.HtmlEncode(Contact.Username);
			}
			else
			{
			}
		}
	
		/// <summary>
		/// Resets every field to its empty state after a save that keeps the form open. Dropdowns
		/// lose their selection, except contact status, which goes back to index 2 as in
		/// fillFields.
		/// </summary>
		private void clearContent()
		{
			// Any exception ends the reset at once and is swallowed, so fields after the failing
			// line keep their old values.
			try
			{
                ddlSalutationID.SelectedIndex = -1;
                ddlSalutationLongID.SelectedIndex = -1;
                ddlTitleID.SelectedIndex = -1;
                txbSurName.Text = "";
				txbFirstName.Text = "" ;
				txbadrMiddleName.Text = "" ;
				txbCompany.Text = "" ;
                ddlPositionID.SelectedIndex = -1;
				txbadrJob_position.Text = "" ;
                ddlJobID.SelectedIndex = -1;
				txbadrJob.Text = "" ;
                ddlBranchID.SelectedIndex = -1;
				txbadrBranch.Text = "" ;
                ddlEmployeeID.SelectedIndex = -1;
				txbadrEmployee.Text = "" ;
                ddlDepartementID.SelectedIndex = -1;
				txbadrDepartement.Text = "" ;
				txbDateOfBirth.Text = "" ;
				txbCompanyFormation.Text = "" ;
                ddlSexID.SelectedIndex = -1;
                ddlMaritalStatusID.SelectedIndex = -1;
				txbAddress1.Text = "" ;
				txbAddress2.Text = "" ;
				txbPostBox.Text = "" ;
                ddlCountryCode.SelectedIndex = -1;
				txbPostalCode.Text = "" ;
				txbCity.Text = "" ;
				txbRegion.Text = "" ;
                ddladrRegionID.SelectedIndex = -1;
				txbadrDistrict.Text = "" ;
                ddladrDistrictID.SelectedIndex = -1;
				txbPhone.Text = "" ;
				txbPhoneCompany.Text = "" ;
				txbadrPhone3.Text = "" ;
				txbadrPhone4.Text = "" ;
				txbadrPhone5.Text = "" ;
				txbMobile.Text = "" ;
				txbFax.Text = "" ;
				txbEmail.Text = "" ;
				txbadrEmail2.Text = "" ;
				mailto = "" ;
				txbWeb.Text = "" ;
				txbadrWeb2.Text = "" ;
				addlblContactID.Text = "" ;
				txbPassword.Text = "" ;
				addlblSubscriberDate.Text = "" ;
                ddlLanguageID.SelectedIndex = -1;
                ddlMailFormatID.SelectedIndex = -1;
                ddlContactStatus.SelectedIndex = 2;
				txbComment.Text = "" ;
				addlblBounceCounter.Text = "" ;
				addlblLastUserID.Text = "" ;
				addlblLastUserDate.Text = "" ;
				addlblSource.Text = "" ;
				ckbTestRecipient.Checked = false;
				chbPartner.Checked = false;
				txbadrSupplement1.Text = "" ;
				txbadrSupplement2.Text = "";
				txbadrSupplement3.Text = "";
				txbadrSupplement4.Text = "";
				txbadrSupplement5.Text = "";
                ddladrSupplementID1.SelectedIndex = -1;
                ddladrSupplementID2.SelectedIndex = -1;
                ddladrSupplementID3.SelectedIndex = -1;
                ddladrSupplementID4.SelectedIndex = -1;
				txbUsername.Text = "" ;

			}
			catch {};
		}


		private void changetype(string type)
		{
		}

		/// <summary>
		/// Applies the form-field configuration for FormId: each row and caption is shown or
		/// hidden, and a panel is shown only when at least one of its fields is visible.
		/// </summary>
		private void fieldLoad()
		{
			// The first table must have the columns visible, formfield and panel, with panel
			// numbered from 1.
			DSVisibleFields = Formfield.VisibleFields(FormId);

			// One flag per panel number; panel n is stored at index n-1. A visible field with a
			// panel number outside 1 to 5 throws IndexOutOfRangeException here.
			bool[] pnlVisible = new bool[5];

            // Every row is handed to setVisibleFields whether visible or not, so hidden fields
            // still have their captions set.
            for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++)
            {
                //zu ermittelnde Werte    
                bool isVisible = Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]);
                setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), isVisible);
                // The panel number is parsed from its string form; a non-numeric value throws
                // FormatException.
                int pnl = int.Parse(DSVisibleFields.Tables[0].Rows[i]["panel"].ToString());
                // A hidden field never sets its panel flag, so a panel whose fields are all hidden
                // stays hidden. Example: Email visible in panel 3 and Fax hidden in panel 3 make
                // pnlContact visible.
                if (isVisible)
                    pnlVisible[pnl - 1] = true;
            }

            // Only indexes 0 to 3 are applied, one to each of the four panels.
            pnlPersonal.Visible = pnlVisible[0];
            pnlAddress.Visible = pnlVisible[1];
            pnlContact.Visible = pnlVisible[2];
            pnlInfo.Visible = pnlVisible[3];
		}

		/// <summary>
		/// Shows or hides one field by name and sets its caption from LocRM, using the same name as
		/// the label key. Example: adrPhone3 targets rowadrPhone3 and lbladrPhone3 and reads the
		/// caption key adrPhone3.
		/// </summary>
		private void setVisibleFields(string row,bool visible)
		{
            #region visible = false falls visible--Variable false sein sollte
            try
            {
                // Records whether a row or caption control was found; only when neither exists is
                // the name treated as a Panel id.
                bool scFlag = false;
                
                //HtmlControls listen verschwinden auch, wenn"visible"-false--->Sichtbarkeit wird auf false gesetzt
                System.Web.UI.HtmlControls.HtmlControl rowControl = this.FindControl("row" + row) as HtmlControl;
                // The "as" casts yield null for a missing control or one of another type, so those
                // cases skip the assignment instead of throwing.
                if (rowControl != null)
                {
                    rowControl.Visible = visible;
                    scFlag = true;
                }
                // The caption is set whatever the visible flag, so a field hidden now still has
                // its text if it is shown later.
                System.Web.UI.WebControls.Literal labelControl = this.FindControl("lbl" + row) as Literal;
                if (labelControl != null)
                {
                    labelControl.Text = LocRM.GetString(row);
                    scFlag = true;
                }

                //sonderfälle
                if (!scFlag)
                {
                    // Fallback for names without row or lbl controls: a Panel whose ID is the bare
                    // field name is shown or hidden directly.
                    System.Web.UI.WebControls.Panel scPanelControl = this.FindControl(row) as Panel;
                    if (scPanelControl != null)
                        scPanelControl.Visible = visible;
                }
            }
            catch
            {
                // Any failure is written to the trace as a warning with the field name and the
                // remaining fields are still processed by fieldLoad.
                Trace.Warn("Autsch" + row);
            }
            #endregion
		}

		/// <summary>
		/// Saves the contact unless its email is already used by another contact, then files new
		/// contacts under the pool topics, creates relations, and finishes by clearing the form or
		/// redirecting. A refused save does nothing further.
		/// </summary>
		protected void savefields (object sender, EventArgs e)
		{
			bool flagContactNew = false;

			saveFlag = false;
			// Duplicate check: the save is allowed when the email is empty, matches nobody, or
			// matches exactly one contact whose id equals the one shown. Example: editing contact
			// 42 with its own address returns one row with id 42, so it saves; a new contact using
			// that address is refused.
			if (txbEmail.Text != "")
			{
				DSSearch = Contact.SearchByEmail(txbEmail.Text);

				if (DSSearch.Tables[0].Rows.Count != 0)
				{
					if ((DSSearch.Tables[0].Rows.Count == 1) && (addlblContactID.Text != "") && (DSSearch.Tables[0].Rows[0]["contact_id"].ToString() == addlblContactID.Text))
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

			// val selects what happens after saving; it stays "0" for an existing contact and
			// comes from the AddressSaveChange setting for a new one.
			if (saveFlag)
			{

				string val = "0";
				if (addlblContactID.Text != "")
				{
					// An existing contact is reloaded from the database by the id carried in the
					// label before it is saved.
					Contact.Load(addlblContactID.Text);
					val = "0";
				}
				else
				{
					try
					{
						// A missing or failing setting falls back to "0", which leads to the
						// default redirect below.
						val = DB.GetScalar("SELECT cu_value FROM CU_SETTINGS WHERE cu_key = N'AddressSaveChange'").ToString();
						
					}
					catch
					{
						val = "0";
					}
				}

				// Checked before Save because the contact id is empty only until the first save.
				if (Contact.ContactID == "")
				{
					flagContactNew = true;
				}
				// Save must run before the pool step, which reads Contact.ContactID as an int.
				Contact.Save();
                
                #region Fügt Kontakt zur "Pool"-Kategorie hinzu                

                // Only contacts created by this save are added to the pool topics; saving an
                // existing contact leaves its topics unchanged.
                if (flagContactNew)
                {
                    try
                    {
                        // The query filters on pool_category + 1, so with pool_category 1 it reads
                        // the topic rows of object 2 that are marked checked.
                        int pool_category = 1;
                        string qry = @" SELECT     fk_categories_topics_id, checked, visible, fk_obj_id, OrCondition
                                    FROM         NL_OBJ_CATEGORIES_TOPICS
                                    WHERE     (fk_obj_id = " + (pool_category + 1) + ") AND (checked = 1)";

                        DataSet ds = DB.GetDataset(qry);
                        // Each checked topic is stored for the new contact through
                        // NL_SaveContactCategoryTopic with checked set to true. Any exception ends
                        // the loop and is swallowed, so later topics are skipped without notice.
                        foreach (DataRow row in ds.Tables[0].Rows)
                        {
                            SqlParameter[] p = new SqlParameter[3];

                            p[0] = new SqlParameter("@fk_categories_topics_id", SqlDbType.Int); p[0].Value = (int.Parse(row["fk_categories_topics_id"].ToString()));
                            p[1] = new SqlParameter("@fk_contact_id", SqlDbType.Int); p[1].Value = (int.Parse(Contact.ContactID));
                            p[2] = new SqlParameter("@checked", SqlDbType.Bit); p[2].Value = (true);

                            DB.ExecuteNonQuerySP("NL_SaveContactCategoryTopic", p);
                        }
                    }
                    catch (Exception)
                    {
                    }
                }
                #endregion
				
				// The id for relations and redirects comes from the first row of Contact.Search();
				// an empty result throws when row 0 is read.
				DSSearch = Contact.Search();
				relationID = Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]);
				//AN Relations
				if (parentID != "")
				{
					// For a parent link the saved contact is the first argument and parentID the
					// second.
					Contact.CreateRelation(relationID,parentID);
				}
				//Bei Relations
				if (childID != "")
				{
					// For a child link the order is reversed: childID first, then the saved
					// contact.
					Contact.CreateRelation(childID,relationID);
				}


				// A relation flag keeps the user on the empty form; otherwise val decides between
				// an edit link, the categories page and the address page.
				if (relationFlag != "" && relationFlag != null)
				{
					changetype(Contact.ContactTypeID);
					clearContent();
				}
				else
				{
					switch (val)
					{
						// Mode "1" stays on the page with an empty form and shows an Edit link to
						// the saved contact. For contact type "1" the link text is the surname and
						// first name; for other types it is the company name.
						case "1":
							if (Contact.ContactTypeID == "1")
							{
                                editLink = "<a href=\"address.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]) + "\" Class=\"Text\" style=\"COLOR: gray; TEXT-DECORATION: underline\">Edit</a>";
                                editLink = editLink + "  " + HttpUtility.HtmlEncode(Convert.ToString(DSSearch.Tables[0].Rows[0]["surname"])) + " " + HttpUtility.HtmlEncode(Convert.ToString(DSSearch.Tables[0].Rows[0]["firstname"]));
							}
							else
							{
                                editLink = "<a href=\"address.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]) + "\" Class=\"Text\" style=\"COLOR: gray; TEXT-DECORATION: underline\">Edit</a>";
                                editLink = editLink + "  " + HttpUtility.HtmlEncode(Convert.ToString(DSSearch.Tables[0].Rows[0]["company"]));
							}
							changetype(Contact.ContactTypeID);
							clearContent();
							break;
						case "2":
							// Mode "2" opens the category page for the saved contact.
							// Response.Redirect ends the request here, so code after savefields in
							// a caller does not run.
							Response.Redirect("ContactCategories.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]));
							break;
						default:
							// Any other value, including the "0" used for existing contacts,
							// reopens the address page on the saved contact.
							Response.Redirect("address.aspx?ContactID=" + Convert.ToString(DSSearch.Tables[0].Rows[0]["contact_id"]));
							break;
					}
				}
			}
			else
			{
			}
		}
	
		/// <summary>
		/// Fills the form from the Contact field and binds one grid: the employee grid for any type
		/// except "1", the employer grid for type "1".
		/// </summary>
		private void LoadContact(string contactID)
		{

			// Fields are filled first so the grid choice below reads ContactTypeID from the same
			// Contact that was just displayed.
			fillContactFields();

            if (Contact.ContactTypeID != "1")
            {
                BoundEmployeeGrid();
            }
            else
            {
                BoundEmployerGrid();
            }
		}

		private void visibleLabel(bool messageTopRed, bool messageTopBlack)
		{
		}

		private void BoundPeopleGrid()
		{
		}

		protected void PeopleGrid_PreRender(object sender, System.EventArgs e)
		{
		}

		protected void PeopleGrid_PageIndexChanging(object sender, System.Web.UI.WebControls.GridViewPageEventArgs e)
		{
		}
	
		private void BoundCompaniesGrid()
		{
		}
	
		protected void CompaniesGrid_RowDataBound(object sender, System.Web.UI.WebControls.GridViewRowEventArgs e)
		{
		}

		protected void CompaniesGrid_SelectedIndexChanging(object sender, System.Web.UI.WebControls.GridViewSelectEventArgs e)
		{
		}

		/// <summary>
		/// A childID in the query string builds a one-entry collection from that contact; otherwise
		/// the current contact's employees are loaded, with status ids below 99 only.
		/// </summary>
		private void BoundEmployeeGrid()
		{
			// QueryString keys are compared case-insensitively, so this test and the ChildID read
			// below use the same value.
			if (Request.QueryString["childID"] != null)
			{
				Renmenex.Contact.Contact DataContact = new Renmenex.Contact.Contact(Request.QueryString["ChildID"]);
				Employees contactCol = new Employees();
				contactCol.Add(DataContact);
			}
			else
			{
				Employees contactCol = new Employees();
				// Contact.ContactID must be numeric here; an empty id makes int.Parse throw
				// FormatException. The second argument is 1, where the subcompany and
				// parent-company methods pass 2.
				contactCol.Load(int.Parse(Contact.ContactID),1,"","fk_contactstatus_id < 99");
			}
		}

		/// <summary>
		/// Query order decides the source: a parentid gives a one-entry collection from that
		/// contact, a childid alone returns at once, and neither loads the current contact's list
		/// with status ids below 99.
		/// </summary>
		private void BoundSubcompanyGrid()
		{
			if (Request.QueryString["parentid"] != null)
			{
				Renmenex.Contact.Contact DataContact = new Renmenex.Contact.Contact(Request.QueryString["parentid"]);
				Employees contactCol = new Employees();
				contactCol.Add(DataContact);			
			}
			else
			{
				if (Request.QueryString["childid"] != null)
				{
                    return;
				}
				else
				{
					Employees contactCol = new Employees();
					contactCol.Load(int.Parse(Contact.ContactID),2,"","fk_contactstatus_id < 99");
				}
			}
		}

		/// <summary>
		/// Same branching as BoundSubcompanyGrid, but the collections are of type Employers instead
		/// of Employees.
		/// </summary>
		private void BoundParentcompanyGrid()
		{
			if (Request.QueryString["parentid"] != null)
			{
				Renmenex.Contact.Contact DataContact = new Renmenex.Contact.Contact(Request.QueryString["parentid"]);
				Employers contactCol = new Employers();
				contactCol.Add(DataContact);		
			}
			else
			{
				if (Request.QueryString["childid"] != null)
				{
					return;
				}
				else
				{
					Employers contactCol = new Employers();
					contactCol.Load(int.Parse(Contact.ContactID),2,"","fk_contactstatus_id < 99");
				}
			}
		}

		protected void EmployeeGrid_RowDataBound(object sender, System.Web.UI.WebControls.GridViewRowEventArgs e)
		{
		}

		protected void EmployeeGrid_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}

		protected void EmployeeNewButton_Click(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Only a ParentID in the query string builds anything: a one-entry Employers collection
		/// from that contact.
		/// </summary>
		private void BoundEmployerGrid()
		{
			if (Request.QueryString["ParentID"] != null)
			{
				Renmenex.Contact.Contact DataContact = new Renmenex.Contact.Contact(Request.QueryString["ParentID"]);
				Employers contactCol = new Employers();
				contactCol.Add(DataContact);
			}
			else
			{
			}
		}

		protected void EmployerGrid_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Saves first, then opens a new address form with the saved contact's id as childID.
		/// </summary>
		protected void EmployerNewButton_Click(object sender, System.EventArgs e)
		{
			// If savefields redirects itself (val other than "1" and no relation flag), that
			// redirect ends the request and the one below is never reached.
			savefields(sender,e);
			// relationID is set only by a successful save; after a refused save on a postback it
			// is still null, so the childID parameter is empty.
			Response.Redirect("address.aspx?childID=" + relationID);			
		}

		protected void SubcompanyGrid_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}

		/// <summary>
		/// Saves, then opens a new address form with the saved contact as parentID and type 2.
		/// </summary>
		protected void SubcompanyNewButton_Click(object sender, System.EventArgs e)
		{
			savefields(sender,e);
			// The same ordering as in EmployerNewButton_Click applies: a redirect inside
			// savefields wins over this one.
			Response.Redirect("address.aspx?parentID=" + relationID + "&type=2");			
		}

		protected void ParentCompanyGrid_SelectedIndexChanged(object sender, System.EventArgs e)
		{
		}

        protected void SubcompanyGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
        {
        }

		/// <summary>
		/// Similar display rule to SetAndCheckSelectedValue but without a result. Each call appends a
		/// read-only Label with the selected text to the dropdown's parent and hides the dropdown
		/// itself.
		/// </summary>
		private void SetSelectedValue(DropDownList dropdown, string value)
		{
            // A missing dropdown or item collection returns at once, adding no label.
            if (dropdown == null || dropdown.Items == null) return;

            // An empty value clears the selection and hides the dropdown, so the field shows
            // nothing.
            if (string.IsNullOrEmpty(value))
			{
                dropdown.SelectedIndex = -1;
                dropdown.Visible = false;
                return;
			}

            // Only the item's value is trimmed, not the argument: an item value "7 " matches "7",
            // but an argument " 7" matches nothing.
            foreach (ListItem item in dropdown.Items)
			{
				// Look for the item and it's value
				if (item.Value.Trim().Equals(value, StringComparison.OrdinalIgnoreCase))
				{
                    // The old selection is cleared first because a DropDownList raises an error at
                    // render time when more than one item is selected.
                    dropdown.SelectedIndex = -1;
					item.Selected = true;
					break;
				}
			}

			// Make the dropdown not visible
			dropdown.Visible = false;

			// Let's add the label with the text to show to the same screen as the drop down
			dropdown.Parent.Controls.Add(new Label() {Text = dropdown.SelectedItem.Text});
		}

        /// <summary>
        /// Selects the item whose trimmed value matches case-insensitively and reports whether one
        /// was found. The dropdown is always hidden, and a Label with the selected text is appended
        /// to its parent only when an item matched, so a value that is not in the list adds no
        /// label.
        /// </summary>
        private bool SetAndCheckSelectedValue(DropDownList dropdown, string value)
        {
            // Unlike SetSelectedValue, the selection is cleared before the search, so a miss
            // leaves no item explicitly selected.
            bool retVal = false;
            if (dropdown == null || dropdown.Items == null) return retVal;

            if (string.IsNullOrEmpty(value))
            {
                dropdown.SelectedIndex = -1;
                dropdown.Visible = false;
                return retVal;
            }

            // Clearing first allows at most one selected item once the loop marks a match.
            dropdown.SelectedIndex = -1;
            foreach (ListItem item in dropdown.Items)
            {
                // Look for the item and it's value
                if (item.Value.Trim().Equals(value, StringComparison.OrdinalIgnoreCase))
                {
                    item.Selected = true;
                    retVal = true;
                    break;
                }
            }

            // Make the dropdown not visible
            dropdown.Visible = false;

            // Let's add the label with the text to show to the same screen as the drop down
            if (retVal)
                dropdown.Parent.Controls.Add(new Label() { Text = dropdown.SelectedItem.Text });
            // fillContactFields reads a false result as the cue to rebind the list in another
            // language and try again.
            return retVal;
        }
        
        /// <summary>
        /// Returns the selected value, or defaultValue when the dropdown or its items are missing
        /// or nothing is selected. Example: a dropdown with no items returns defaultValue.
        /// </summary>
        private string GetSelectedValue(DropDownList dropdown, string defaultValue)
        {
            // For a DropDownList with items, SelectedIndex reads as 0 when nothing was chosen, so
            // this returns the first item's value rather than the default in that case.
            if (!(dropdown != null && dropdown.Items != null && dropdown.SelectedIndex >= 0) || dropdown.SelectedItem == null)
                return defaultValue;
            else
                return dropdown.SelectedValue;
        }

		/// <summary>
		/// Rebinding replaces the list's items. Salutations and SalutationsLong take showAll before
		/// the language, whereas the other lookup collections take the language first.
		/// </summary>
		public void FillDdlSalutation(bool showAll,int ilang)
		{
            ddlSalutationID.DataSource = new Salutations(showAll, ilang);
            ddlSalutationID.DataBind();
		}

		/// <summary>
		/// Titles take the language first and then showAll, the reverse of Salutations.
		/// </summary>
		public void FillDdlTitle(bool showAll,int ilang)
		{
            ddlTitleID.DataSource = new Titles(ilang, showAll);
            ddlTitleID.DataBind();
		}

		public void FillDdlPosition(bool showAll,int ilang)
		{
            ddlPositionID.DataSource = new Positions(ilang, showAll);
            ddlPositionID.DataBind();
		}
	
		public void FillDdlJob(bool showAll,int ilang)
		{
            ddlJobID.DataSource = new Jobs(ilang, showAll);
            ddlJobID.DataBind();
		}

		public void FillDdlBranch (bool showAll,int ilang)
		{
            ddlBranchID.DataSource = new Branches(ilang, showAll);
            ddlBranchID.DataBind();
		}

		public void FillDdlDepartment (bool showAll,int ilang)
		{
            ddlDepartementID.DataSource = new Departments(ilang, showAll);
            ddlDepartementID.DataBind();
		}

		public void FillDdlCountry (bool showAll,int ilang)
		{
            ddlCountryCode.DataSource = new Countries(ilang, showAll);
            ddlCountryCode.DataBind();
		}

		/// <summary>
		/// Contact states take only a language and have no showAll switch.
		/// </summary>
		public void FillDdlContactStatus (int ilang)
		{
            ddlContactStatus.DataSource = new ContactStates(ilang);
            ddlContactStatus.DataBind();
		}

		/// <summary>
		/// Binds one of the four supplement dropdowns chosen by supplementNumber; a number outside
		/// 1 to 4 binds nothing.
		/// </summary>
		public void FillDdlSupplementId (int ilang, bool showAll, int supplementNumber)
		{
            // The same supplementNumber is handed to the Supplements collection, so each list
            // holds the entries for its own supplement slot.
            switch (supplementNumber)
            {
                case 1:
                    ddladrSupplementID1.DataSource = new Supplements(ilang, showAll, supplementNumber);
                    ddladrSupplementID1.DataBind();
                    break;
                case 2:
                    ddladrSupplementID2.DataSource = new Supplements(ilang, showAll, supplementNumber);
                    ddladrSupplementID2.DataBind();
                    break;
                case 3:
                    ddladrSupplementID3.DataSource = new Supplements(ilang, showAll, supplementNumber);
                    ddladrSupplementID3.DataBind();
                    break;
                case 4:
                    ddladrSupplementID4.DataSource = new Supplements(ilang, showAll, supplementNumber);
                    ddladrSupplementID4.DataBind();
                    break;
            }			
		}

		public void FillDdlRegion (bool showAll,int ilang)
		{
            ddladrRegionID.DataSource = new Regions(ilang, showAll);
            ddladrRegionID.DataBind();
		}

		public void FillDdlDistrict (bool showAll,int ilang)
		{
            ddladrDistrictID.DataSource = new Districts(ilang, showAll);
            ddladrDistrictID.DataBind();
		}

		/// <summary>
		/// Uses the same argument order as Salutations: showAll, then the language.
		/// </summary>
		public void FillDdlSalutationLong(bool showAll,int ilang)
		{
            ddlSalutationLongID.DataSource = new SalutationsLong(showAll, ilang);
            ddlSalutationLongID.DataBind();
		}

		/// <summary>
		/// Takes the language first, like most lookup collections here.
		/// </summary>
		public void FillDdlSex(bool showAll,int ilang) 
		{
            ddlSexID.DataSource = new Sexes(ilang, showAll);
            ddlSexID.DataBind();
		}

		/// <summary>
		/// Fills the marital status list; the method name is spelled FillDdlMarialStatus, and
		/// callers must use that spelling.
		/// </summary>
		public void FillDdlMarialStatus(bool showAll,int ilang) 
		{
            ddlMaritalStatusID.DataSource = new MaritalStates(ilang, showAll);
            ddlMaritalStatusID.DataBind();
		}
	}
}
