/*
 * Shows a contact's stored profile and address data in an editable web form and writes the changes
 * back, picking the contact from the "p" query-string value. On every request Page_Load loads the
 * contact through Query.CourseSettingsQuery, derives the active language from the contact and sets
 * the static labels. On the first request only, it then binds the lookup lists, copies the contact
 * into the inputs and applies the per-form obligatory, visible and hidden field settings for
 * Query.FormID, in that order. Those settings find controls by joining a prefix ("lbl", "row",
 * "addrow", "rfv", "rva", "txb", "ddl") to each formfield name from the database, and they
 * silently skip any name that has no matching control. butSave_Click copies the inputs back into
 * the contact loaded in the same request and saves it. When Query.NLDeliveryID is not "0", the
 * first view and each save are also recorded through Utility.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Text;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.SessionState;
using UC = Renmenex.Contact.UI.Controls;
using Renmenex.MessageHandler;

namespace Renmenex.PublicForms.UI{
	public partial class CourseAddress : System.Web.UI.UserControl{
		#region Variable(n)
		/// <summary>
		/// Query supplies the course settings query passed to Contact.Load, and Page_Load and
		/// butSave_Click read Query.FormID and Query.NLDeliveryID only after that call has run.
		/// </summary>
		Query Query = new Query();
		Address Address = new Address();
		/// <summary>
		/// Utility records delivery clicks on the first view and change counts on save, in both
		/// cases only when NLDeliveryID is not "0".
		/// </summary>
		Utility Utility = new Utility();
		UtilityCheck UtilityCheck = new UtilityCheck();
		#endregion
		#region Protected Variable(n)
    protected Language CULanguage;
    protected Languages CULanguages;
    protected Renmenex.ContentUpdate.Field CULabelling;
    protected Renmenex.Contact.Labelling DBLabelling;
    protected Formfield Formfield;
    protected Renmenex.Contact.Contact Contact;
    protected DataSet DSContact;
    /// <summary>
    /// The three field-setting datasets are refilled by setVisible, setObligatoryFields and
    /// setHiddenFields, and each is read only by the loop that fills it. Every row carries a
    /// "formfield" name, plus a "visible" or "obligatory" flag where that method uses one.
    /// </summary>
    protected DataSet DSVisibleFields;
    protected DataSet DSObligatoryFields;
		protected DataSet DSHiddenFields;
    /// <summary>
    /// Holds the active language code as a string. InitLists and CULabelling convert it with
    /// Convert.ToInt32, and setHiddenFields matches it against ddlLanguageID item values, so it has
    /// to be numeric and also a value in that list.
    /// </summary>
    protected string Language;
    protected bool countUser;
		#endregion

    #region Protected Control(s)
    /// <summary>
    /// Fields below are grouped per form field: a row container, a Label, a Literal caption, a
    /// validator and an input. The dynamic lookups only reach the Literal, row, validator and input
    /// whose ids equal prefix plus the exact formfield string from the database.
    /// </summary>
    protected HtmlGenericControl IntroLabel;
    protected HtmlGenericControl MessageInfo;
    protected HtmlGenericControl MessageLabel;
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

    /// <summary>
    /// Salutation is a RadioButtonList with no label caption or validator of its own. Visibility
    /// and obligatory lookups for "SalutationID" can therefore only affect rowSalutationID and
    /// lblSalutationID.
    /// </summary>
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

    /// <summary>
    /// Several ids here carry an "adr" part (rowadrMiddleName, lbladrMiddleName) while their
    /// validator and input do not (rfvMiddleName, txbMiddleName). A single formfield name therefore
    /// matches only one of the two spellings.
    /// </summary>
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
    /// One row holds both postal code and city, so hiding "PostalCode" hides the city input as
    /// well. setObligatoryFields gives these two text boxes their own CSS classes.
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
    
    /// <summary>
    /// The password box is never filled from the contact. setContactContent copies it only when the
    /// user typed something, so a blank box keeps the stored password.
    /// </summary>
    protected HtmlGenericControl rowPassword;
    protected Label PasswordLabel;
    protected Literal lblPassword;
    protected RequiredFieldValidator rfvPassword;
    protected TextBox txbPassword;

    /// <summary>
    /// This row can be hidden by setHiddenFields, which then forces the list to the active
    /// language. The value is still posted back and saved.
    /// </summary>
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
    /// Comment is the one field declared here with an extra "addrow" container. setVisibleFields
    /// toggles that container together with rowComment.
    /// </summary>
    protected HtmlGenericControl rowComment;
    protected Label CommentLabel;
    protected Literal lblComment;

    /* öffentliche einzeilige Bemerkung */
    protected HtmlGenericControl addrowComment;

    protected TextBox txbComment;

    protected Button butSave;
    protected Button butClear;
    #endregion

    /// <summary>
    /// Steps run on every request: load the contact, set the language, set the labels and hide the
    /// success message. The field setup inside the IsPostBack block runs only on the first GET.
    /// Postbacks rely on view state to keep the bound lists, the inputs, the validator Enabled
    /// flags and the row Visible flags.
    /// </summary>
    protected void Page_Load(Object sender, EventArgs e)
    {
      // Einbinden der Datenbank
      Contact = new Renmenex.Contact.Contact();
      // Every request creates new Contact, Formfield and content-update objects. This is why
      // butSave_Click saves a contact freshly loaded from the database, not one carried over from
      // the earlier request.
      Formfield = new Formfield();
      CULanguage = new Renmenex.ContentUpdate.Language();
      CULanguages = new Renmenex.ContentUpdate.Languages();
      // CULabelling is shared by Labelling() and the delivery block below. Each LoadByName call
      // replaces the field set the object holds.
      CULabelling = new Renmenex.ContentUpdate.Field();

      // Kontaktdaten laden
      Contact.Load(Query.CourseSettingsQuery(Request.QueryString["p"]));
      // aktive Sprache setzen
      Language = CULanguage.GetActiveLanguage(Contact.LanguageID);
      // DBLabelling Klasse einbinden.
      DBLabelling = new Renmenex.Contact.Labelling(Language);
      // Sprache an CULabelling übergeben.
      CULabelling.LanguageCode = Convert.ToInt32(Language);
      // Beschriftungen laden/ setzen
      Labelling();
      // Erfolgsmeldung verstecken
      MessageInfo.Visible = false;
      // Beim ersten seitenaufruf
      if (!Page.IsPostBack)
      {
        // Dropdownfelder laden
        InitLists();
        // Content Laden
        setFormContent();
        // Benötigte Felder setzen
        setObligatoryFields(Convert.ToInt32(Query.FormID));
        // Visible Felder setzen
        setVisible(Convert.ToInt32(Query.FormID));
        // Versteckte Felder setzen
        setHiddenFields(Convert.ToInt32(Query.FormID));
      }
      // A delivery ID of "0" means there is no delivery to track. Otherwise "course_common_B" is
      // loaded here, after Labelling() has already read its texts from "course_address_B", so
      // moving this block above Labelling() would change which field set Labelling() reads.
      if(Query.NLDeliveryID !="0")
      {
        // Labelling_NodeID zuordnen
        CULabelling.LoadByName("course_common_B");
        // The click is saved only on a non-postback request, and it passes the "CourseAddress"
        // text from the common field set. Because butClear_Click redirects with a fresh GET, it
        // also leads to this call again.
        if(!Page.IsPostBack)Utility.SaveDeliveryClick(Query.NLDeliveryID,"-10",Contact.ContactID,"101",CULabelling.Fields["CourseAddress"].Value,Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));
      }
    }
    // Labelling####################################################################
    private void Labelling(){
      // Content Update
      CULabelling.LoadByName("course_address_B");
      // IntroLabel
      IntroLabel.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
      // MessageLabel
      MessageLabel.InnerHtml = CULabelling.Fields["MessageLabel"].Value;
    
      // Becomes the heading of the validation summary. The error lines under it come from the
      // ErrorMessage texts set in setObligatoryFields.
      ValidationSummary1.HeaderText = CULabelling.Fields["HeaderLabel"].Value;

      // Buttons
      butSave.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value,true);
      // The intro and message labels above are set as InnerHtml as they are. Both button captions
      // pass through EditorReplaceUmlaut first.
      butClear.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);
    }
    // Sichtbare Felder #############################################################
    private void setVisible(int Form){
      // Sichtbare Daten holen
      DSVisibleFields = Formfield.VisibleFields(Form);
      // Durchlauf durch die einzelnen Datensätze
      for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++){
        // Convert.ToBoolean throws on a DBNull "visible" value, and that exception is outside any
        // try block. It would abort Page_Load on the first request.
        setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(),Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
      }
    }

    // setVisibleFields

    // Setzt den Controls das entsprechende Visible
    private void setVisibleFields(string row,Boolean visible){
      
      // The caption is replaced by the database label even when the row ends up hidden. A missing
      // Literal gives a null reference, and a control of another type gives an invalid cast; both
      // are swallowed, so the field's other settings still run.
      try{
        ((Literal)FindControl("lbl" + row)).Text = DBLabelling.GetString(row);
      }
      catch{}

      // Both visibility lines share one try block. For "Comment" the code sets rowComment and then
      // addrowComment; for "Email" there is no "rowEmail" control, so the first line throws and
      // the second never runs. For most fields the row is set and the missing addrow control
      // throws harmlessly afterwards.
      try{
        FindControl("row" + row).Visible = visible;
        FindControl("addrow" + row).Visible = visible;
      }
      catch{}
    }

    // Benötigte Felder #############################################################
    private void setObligatoryFields(int formular){
      // Benötigte Felder holen
      DSObligatoryFields = Formfield.ObligatoryFields(formular);
      // Durchlauf durch die einzelnen Datensätze
      for (int i = 0; i < DSObligatoryFields.Tables[0].Rows.Count; i++){
        // The formfield name is used as is to build "rfv", "rva", "txb" and "ddl" ids below.
        string row = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();
        // This is a direct cast, not Convert. A DBNull or non-boolean "obligatory" value throws
        // outside the try blocks and ends the loop.
        bool oblig = (bool)DSObligatoryFields.Tables[0].Rows[i]["obligatory"];

        // A text field like "SurName" enables rfvSurName, takes its error text from the database
        // label with every "*" removed, and gets the "validation" CSS class; the range-validator
        // block then fails on the missing rvaSurName and is skipped. A list field like "TitleID"
        // fails in the first block and is handled in the second. CSS classes are set only when the
        // matching validator was found, because they share its try block. City and PostalCode get
        // their own classes, "MiddleValidation" and "SmallValidation".
        if (oblig){
          // Required Field
          try{
            ((RequiredFieldValidator)FindControl("rfv" + row)).Enabled = true;
            ((RequiredFieldValidator)FindControl("rfv" + row)).ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
            // styles für die Validierung der Felder 
               if (row == "City")
               ((TextBox)FindControl("txb" + row)).CssClass = "MiddleValidation";
               else if (row == "PostalCode")
                 ((TextBox)FindControl("txb" + row)).CssClass = "SmallValidation";
               else
                 ((TextBox)FindControl("txb" + row)).CssClass = "validation";
             }
            catch{}
          // Range Validator
          try{
            ((RangeValidator)FindControl("rva" + row)).Enabled = true;
            ((RangeValidator)FindControl("rva" + row)).ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
            ((DropDownList)FindControl("ddl" + row)).CssClass = "validation";
          }
          catch{}
        }
        else{
          // Required Field
          try{
            ((RequiredFieldValidator)FindControl("rfv" + row)).Enabled = false;
          }
          catch{}
          // Range Validator
          try{
            ((RangeValidator)FindControl("rva" + row)).Enabled = false;
          }
          catch{}
        }
      }
    }
    // Versteckte Felder  #############################################################
    private void setHiddenFields(int formular){
      // Versteckte Felder holen
      DSHiddenFields = Formfield.HiddenFields(formular);
      // Durchlauf durch die einzelnen Datensätze
      for (int i = 0; i < DSHiddenFields.Tables[0].Rows.Count; i++){
        // Only "LanguageID" is handled here; any other hidden formfield name is ignored.
        string row = DSHiddenFields.Tables[0].Rows[i]["formfield"].ToString();
        // Sprache
        if(row == "LanguageID"){
          // Eingestellte Sprache
          ddlLanguageID.SelectedIndex = -1;
          // This runs after InitLists and setFormContent and overrides the contact's stored
          // language with the active one. FindByValue returns null when Language is not among the
          // list values, and the null reference here is not caught.
          ddlLanguageID.Items.FindByValue(Language).Selected = true;
          // Verstecke Zeile
          FindControl("rowLanguageID").Visible = false;
        }
      }
    }
    
    // Events ######################################################################
    protected void butSave_Click(object sender, EventArgs e){
      // Only validators enabled by setObligatoryFields, plus always-on ones such as the e-mail
      // validators, count towards IsValid. Disabled validators are skipped.
      if (Page.IsValid){
        // Form values must be copied before Save. Properties not assigned in setContactContent,
        // such as an unchanged password, keep the values loaded in Page_Load.
        setContactContent();
        Contact.Save();
        // MessageInfo zeigen
        MessageInfo.Visible = true;
        //info ins delivery_access_statistics schreiben 
        if(Query.NLDeliveryID !="0")
        {
          // Records the change under the same delivery ID used for the click in Page_Load.
          Utility.SaveDeliveryChangeCount(Query.NLDeliveryID,"-10",Contact.ContactID);
        }
      }
    }

    protected void butClear_Click(object sender, EventArgs e){
      // Redirecting to the same URL throws away the posted values. The next GET reloads the stored
      // contact and rebuilds the form from scratch.
      Response.Redirect(Request.Url.AbsoluteUri);
    }

    // Setzt Contact Objekt
    private void setContactContent(){
      // Every list value is read through SelectedItem. This returns null when a list has no
      // selected item, as the radio button list can, so the copy would fail here. A DropDownList
      // with items falls back to its first item.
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
      // Password nur setzen, wenn Password auch geändert wurde.
      if (txbPassword.Text != "")
        Contact.Password = txbPassword.Text;
      // The language comes from the list even when its row is hidden. In that case it holds the
      // active language set in setHiddenFields.
      Contact.LanguageID = ddlLanguageID.SelectedItem.Value;
      Contact.MailFormatID = ddlMailFormatID.SelectedItem.Value;
      Contact.Comment = txbComment.Text;
      Contact.Code = Contact.Code;
      Contact.Supplement1 = txbSupplement1.Text;
      Contact.Supplement2 = txbSupplement2.Text;
      Contact.Supplement3 = txbSupplement3.Text;
      Contact.Supplement4 = txbSupplement4.Text;
      Contact.Supplement5 = txbSupplement5.Text;
      // Only four supplement lists exist against five supplement text boxes, so Supplement5 has no
      // ID counterpart.
      Contact.Supplement1ID = ddlSupplement1.SelectedItem.Value;
      Contact.Supplement2ID = ddlSupplement2.SelectedItem.Value;
      Contact.Supplement3ID = ddlSupplement3.SelectedItem.Value;
      Contact.Supplement4ID = ddlSupplement4.SelectedItem.Value;
    }
    // Setzt Content auf der Form ####################################################
    private void setFormContent(){
      // The radio list has just been bound in InitLists, so nothing is selected yet and it needs
      // no reset first. FindByValue returns null when the contact's stored value is not a list
      // item, and the null reference is not caught.
      ddlSalutationID.Items.FindByValue(Contact.SalutationID).Selected = true;
      // Each DropDownList is cleared with SelectedIndex = -1 before an item is selected. A
      // single-select DropDownList with two selected items throws when rendered.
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
      ddlLanguageID.SelectedIndex = -1;
      ddlLanguageID.Items.FindByValue(Contact.LanguageID).Selected = true;
      ddlMailFormatID.SelectedIndex = -1;
      ddlMailFormatID.Items.FindByValue(Contact.MailFormatID).Selected = true;
      txbComment.Text = Contact.Comment;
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
    // Lädt DropDownLists ############################################################
    private void InitLists(){
      // Throws a FormatException if the active language code is not an integer. All
      // language-dependent lists below use this number.
      int languages = Convert.ToInt32(Language);
      #region DropDownLists
      // The language list is loaded with argument 0, not the active language number, and is bound
      // directly as the data source.
      CULanguages.Load(0);
      ddlLanguageID.DataSource = CULanguages;
      ddlLanguageID.DataBind();
      ddlCountryCode.DataSource = new Countries(languages, false);
      ddlCountryCode.DataBind();
      ddlTitleID.DataSource = new Titles(languages, false);
      ddlTitleID.DataBind();
      // Salutations takes its flag and language in reverse order compared with the other list
      // classes.
      ddlSalutationID.DataSource = new Salutations(false, languages);
      ddlSalutationID.DataBind();
      ddlPositionID.DataSource = new Positions(languages, false);
      ddlPositionID.DataBind();
      ddlJobID.DataSource = new Jobs(languages, false);
      ddlJobID.DataBind();
      ddlBranchID.DataSource = new Branches(languages, false);
      ddlBranchID.DataBind();
      // Employee numbers and mail formats are built without the language number, so their items do
      // not depend on the active language.
      ddlEmployeeID.DataSource = new EmployeeNumbers();
      ddlEmployeeID.DataBind();
      ddlDepartementID.DataSource = new Departments(languages, false);
      ddlDepartementID.DataBind();
      ddlSexID.DataSource = new Sexes(languages, false);
      ddlSexID.DataBind();
      ddlMaritalStatusID.DataSource = new MaritalStates(languages, false);
      ddlMaritalStatusID.DataBind();
      ddlMailFormatID.DataSource = new MailFormats(false);
      ddlMailFormatID.DataBind();
      ddlRegion.DataSource = new Regions(languages, false);
      ddlRegion.DataBind();
      ddlDistrict.DataSource = new Districts(languages, false);
      ddlDistrict.DataBind();
      // The last constructor argument picks the supplement set, 1 to 4, one for each supplement
      // list.
      ddlSupplement1.DataSource = new Supplements(languages, false, 1);
      ddlSupplement1.DataBind();
      ddlSupplement2.DataSource = new Supplements(languages, false, 2);
      ddlSupplement2.DataBind();
      ddlSupplement3.DataSource = new Supplements(languages, false, 3);
      ddlSupplement3.DataBind();
      ddlSupplement4.DataSource = new Supplements(languages, false, 4);
      ddlSupplement4.DataBind();
      #endregion
    }
	}
}
