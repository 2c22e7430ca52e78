/*
 * Renders a configurable sign-up form for one course and, on a valid submit, creates or
 * reactivates the contact, links it to the course with the chosen interval and hour, mails a
 * confirmation and redirects. Page_Load sets the language from the query string and loads the
 * labels. It then looks up the course and applies the form's visible, obligatory and hidden field
 * settings from Formfield; the drop-downs are filled only on the first request. Posted topic
 * checkboxes are merged into a comma-delimited topic list and a per-topic dictionary, both handed
 * to PublicCategories. Contact, Course and CULabelling are shared by all methods, and CULabelling
 * only ever holds the labelling record loaded last.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Renmenex.PublicForms.UI {
    public class CourseRegistration : System.Web.UI.UserControl {
    /// <summary>
    /// Page_Load first passes it the value of the "p" query-string parameter; FormID and CourseID
    /// are read from it after that, so any use before Page_Load runs sees it unprimed.
    /// </summary>
    private Query Query = new Query();
    private Address Address = new Address();
    private Utility Utility = new Utility();
    private UtilityCheck UtilityCheck = new UtilityCheck();
    /// <summary>
    /// Configured field by field in BuildEmail and then sent; one instance per control, so each
    /// request sends at most what BuildEmail sets last.
    /// </summary>
    private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();
    private PublicCategories PublicCategories = new PublicCategories();

    /// <summary>
    /// Each request builds these four objects again in Page_Load. None of them keep values across
    /// postbacks.
    /// </summary>
    protected ContentUpdate.Language CULanguage;
    protected ContentUpdate.Languages CULanguages;
    /// <summary>
    /// Shared by Labelling, setRedirect and BuildEmail. Each LoadByName replaces the loaded record,
    /// so Fields must be read right after the matching load.
    /// </summary>
    protected ContentUpdate.Field CULabelling;

    /// <summary>
    /// Field captions for the active language, used for label texts and for validator error
    /// messages.
    /// </summary>
    protected Contact.Labelling DBLabelling;
    protected Contact.Formfield Formfield;

    protected Contact.Contact Contact;
    protected Contact.Course Course;

    protected DataSet DSVisibleFields;
    protected DataSet DSObligatoryFields;
    protected DataSet DSHiddenFields;
    /// <summary>
    /// Numeric language code kept as a string; converted with Convert.ToInt32 wherever a number is
    /// needed, so a non-numeric value throws there.
    /// </summary>
    protected string Language;
    protected HtmlGenericControl MessageLabel;
    /// <summary>
    /// Comma-delimited topic ids. After GetCheckedValue it always starts and ends with a comma,
    /// e.g. ",5,12,", so whole ids can be matched with ",id,".
    /// </summary>
    protected string CatTopicID;
    protected string LangFormName;
    /// <summary>
    /// Maps a topic id to the value posted by its checked language checkbox. Filled in
    /// GetCheckedValue and passed to PublicCategories in Page_Load.
    /// </summary>
    private System.Collections.Generic.Dictionary<string, string> languageCheckedList = new System.Collections.Generic.Dictionary<string, string>();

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
    protected HtmlGenericControl TextLabel;
    protected Button butSave;
    protected HtmlGenericControl Text2Label;
    protected Literal HiddenCategoriesLiteral;
    protected HtmlGenericControl IntervalDiv;
    protected HtmlGenericControl IntroLabel;
    protected Label IntervalLabel;
    protected DropDownList IntervalDropDown;
    protected HtmlGenericControl HourLi;
    protected Label HourLabel;
    protected DropDownList HourDropDown;


    /// <summary>
    /// Steps must run in this order. Language has to be known before the labels and DBLabelling are
    /// built, and the course must be searched before SetCourse reads its flags and defaults.
    /// GetCheckedValue must finish before its dictionary is handed to PublicCategories.
    /// </summary>
    protected void Page_Load(object sender, EventArgs e) {
      Course = new Contact.Course();
      this.Contact = new Contact.Contact();

      CULabelling = new ContentUpdate.Field();
      CULanguage = new ContentUpdate.Language();
      CULanguages = new ContentUpdate.Languages();
      Formfield = new Contact.Formfield();


      // The resolved language drives every later lookup: labels, drop-down contents and the hidden
      // LanguageID default.
      Language = CULanguage.GetActiveLanguage(Query.CourseRegistrationQuery(Utility.GetQueryString("p","")));
      DBLabelling = new Contact.Labelling(Language);
      CULabelling.LanguageCode = Convert.ToInt32(Language);
      Labelling();

      Course.CourseID = Convert.ToInt32(Query.CourseID);
      Course.searchCourse();

      // Without a FormID no field visibility is applied, but the later calls still convert
      // Query.FormID, and Convert.ToInt32 of null gives 0.
      if (!String.IsNullOrEmpty(Query.FormID)) {
        setVisible(Convert.ToInt32(Query.FormID));
      }

      CatTopicID = Utility.GetFormRequest("CatTopicID", "");
      LangFormName = Utility.GetFormRequest("LangFormName", "");
      GetCheckedValue();
      this.PublicCategories.LanguageCheckedList = languageCheckedList;

      // Lists, course drop-downs, validators and hidden category fields are set only on the first
      // request. On postback the posted selections are read back from the controls instead.
      if (Page.IsPostBack == false) {
        SetCourse();
        setObligatoryFields(Convert.ToInt32(Query.FormID));
        InitLists();
        HiddenCategoriesLiteral.Text = PublicCategories.getCategoriesAsHidden(Query.FormID);
      }
      // Runs on every request and after InitLists on the first one, so ddlLanguageID already holds
      // its items when the default language is selected.
      setHiddenFields(Convert.ToInt32(Query.FormID));
    }

    /// <summary>
    /// Loads three labelling records in turn. Each block reads only the fields of the record loaded
    /// just above it.
    /// </summary>
    private void Labelling() {
      CULabelling.LoadByName("course_registration_B");
      
        TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
        Text2Label.InnerHtml = CULabelling.Fields["Text2Label"].Value;
        ValidationSummary1.HeaderText = CULabelling.Fields["HeaderText"].Value;
        butSave.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value,true);

        CULabelling.LoadByName("course_properties_B");
        IntroLabel.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
        IntervalLabel.Text = CULabelling.Fields["IntervalLabel"].Value;
        HourLabel.Text = CULabelling.Fields["HourLabel"].Value;


        CULabelling.LoadByName("Message_Labelling");
        revEmail.Enabled = true;
        // The Email caption with its asterisks removed, followed by the "Korrekt" text. For
        // example, "E-Mail*" becomes "E-Mail " plus that text.
        revEmail.ErrorMessage = DBLabelling.GetString("Email").Replace("*", "") + " " + CULabelling.Fields["Korrekt"].Value;


    }

    /// <summary>
    /// Each row of the form's field list gives a field name and a visibility flag. The name is
    /// passed on as the suffix that the matching controls are looked up by.
    /// </summary>
    private void setVisible(int Form) {
      DSVisibleFields = Formfield.VisibleFields(Form);
      for (int i = 0; i < DSVisibleFields.Tables[0].Rows.Count; i++) {
        setVisibleFields(DSVisibleFields.Tables[0].Rows[i]["formfield"].ToString(), Convert.ToBoolean(DSVisibleFields.Tables[0].Rows[i]["visible"]));
      }
    }

    /// <summary>
    /// Relies on the naming scheme "lbl", "row" and "addrow" plus the field name. FindControl
    /// returns null for a missing control, so the cast or the property access throws and the empty
    /// catch skips that control.
    /// </summary>
    private void setVisibleFields(string row, bool visible) {
      try {
        ((Literal)FindControl("lbl" + row)).Text = DBLabelling.GetString(row);
      } catch {}
      try {
        // Order matters here. The row is set first, so for most fields, which have no "addrow"
        // control, the row still changes before the second lookup throws. Only Comment has both
        // controls.
        FindControl("row" + row).Visible = visible;
        FindControl("addrow" + row).Visible = visible;
      } catch {}
    }

    /// <summary>
    /// A field is backed either by a text box with a RequiredFieldValidator or by a drop-down with
    /// a RangeValidator. Both are tried in separate blocks, so the kind that is missing simply
    /// fails its own block.
    /// </summary>
    private void setObligatoryFields(int formular) {
      DSObligatoryFields = Formfield.ObligatoryFields(formular);
      for (int i = 0; i < DSObligatoryFields.Tables[0].Rows.Count; i++) {
        string row = DSObligatoryFields.Tables[0].Rows[i]["formfield"].ToString();
        // A direct unboxing cast, so the column must hold a boolean. A DBNull here throws, and
        // nothing in this method catches it.
        bool enable = (bool)DSObligatoryFields.Tables[0].Rows[i]["obligatory"];
        if (enable) {
          try {
            ((RequiredFieldValidator)FindControl("rfv" + row)).Enabled = true;
            ((RequiredFieldValidator)FindControl("rfv" + row)).ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
            ((TextBox)FindControl("txb" + row)).CssClass = "validation";
          } catch {}
          try {
            ((RangeValidator)FindControl("rva" + row)).Enabled = true;
            ((RangeValidator)FindControl("rva" + row)).ErrorMessage = DBLabelling.GetString(row).Replace("*", "");
            ((DropDownList)FindControl("ddl" + row)).CssClass = "validation";
          } catch {}
        } else {
          // Fields listed as not obligatory get their validator switched off explicitly, whichever
          // of the two kinds exists.
          try {((RequiredFieldValidator)FindControl("rfv"+row)).Enabled = false;} catch {}
          try {((RangeValidator)FindControl("rva"+row)).Enabled = false;} catch {}
        }
      }
      // Set for every form, whether or not the loop listed SalutationID. The salutation input is a
      // RadioButtonList with the "ddl" prefix, so the text-box step above never matches it.
      rfvSalutationID.ErrorMessage = DBLabelling.GetString("SalutationID").Replace("*", "");
    }

    /// <summary>
    /// Only LanguageID is handled among the hidden fields; any other name in the list has no effect
    /// here.
    /// </summary>
    private void setHiddenFields(int formular) {
      DSHiddenFields = Formfield.HiddenFields(formular);
      for (int i = 0; i < DSHiddenFields.Tables[0].Rows.Count; i++) {
        string row = DSHiddenFields.Tables[0].Rows[i]["formfield"].ToString();

        //LanguageID
        if (row=="LanguageID") {
          // Clearing the selection first keeps the drop-down from ending up with two selected
          // items, which ASP.NET rejects when rendering. FindByValue returns null if the active
          // language is not in the list, and the next line then throws.
          ddlLanguageID.SelectedIndex=-1;
          ddlLanguageID.Items.FindByValue(Language).Selected=true;
          FindControl("rowLanguageID").Visible=false;
        }
      }
    }

    /// <summary>
    /// Runs only when every enabled validator passes. The e-mail address decides between creating a
    /// new contact and handling an existing one. Both paths end in a confirmation mail and a
    /// redirect.
    /// </summary>
    protected void butSave_Click(object sender, EventArgs e) {
      if (Page.IsValid == true) {
        string _contactid = Address.GetContactID(txbEmail.Text);
        // "0" is the value for an address that has no contact yet.
        if (_contactid == "0") {
          setContact();
          // Save and then Search. ContactID is read only after Search, both for the categories and
          // for the course link.
          Contact.Save();
          Contact.Search();
          PublicCategories.saveCategories(CatTopicID, this.Contact.ContactID);
          SaveCourseContact();
          BuildEmail("course_mail_A");
        } else {
          Contact.Load(_contactid);
          //aktiv
          if (Contact.ContactStatus == "3") {
            // An active contact gets the submitted categories only if this check passes; otherwise
            // its categories are left as they are.
            if (Address.CheckUserCategoriesOptIn(Contact.Email, CatTopicID)) {
              PublicCategories.saveCategories(CatTopicID, Contact.ContactID);
            }
          } else {
            // && binds tighter than ||. So this reads as (status "9" and changed at least 90 days
            // ago) or status "10". Example: status "9" changed 30 days ago fails both parts and
            // goes to the else branch.
            if (Contact.ContactStatus == "9" && DateTime.Now.Subtract(Contact.Status_Change_Date).TotalDays >= 90 || Contact.ContactStatus == "10") {
              //soft bounces + Abmelder
              Contact.ContactStatus = "200";
              Contact.Save();
              Contact = new Renmenex.Contact.Contact();
              setContact();
              Contact.Save();
              Contact.Search();
            }
            else {
              // Starts from "3" and switches to "2" when the form's opt-in mode is "2" or "3"; the
              // same rule applies to new contacts in setContact.
              Contact.ContactStatus = "3";
              if (Address.GetOptInMode(int.Parse(this.Query.FormID)) == "2") {
                Contact.ContactStatus = "2"; //Optin ON
              }
              if (Address.GetOptInMode(int.Parse(this.Query.FormID)) == "3") {
                Contact.ContactStatus = "2"; //Optin ON
              } 
              Contact.Update();
            }
          }
          // Only the create path links the contact to the course unconditionally. Here the link is
          // added only if none exists, so a repeat sign-up does not duplicate it.
          checkCourseContact();
          BuildEmail("course_mail_A");
        }
        setRedirect();
      }
      
    }

    /// <summary>
    /// A non-empty URL field in the labelling record wins. Otherwise the current address is reused
    /// with "p=1" replaced. Response.Redirect ends the request, so nothing after it runs.
    /// </summary>
    private void setRedirect() {

      CULabelling.LoadByName("course_registration_C");
      if (CULabelling.Fields["URL"].Value != "") {
        Response.Redirect(CULabelling.Fields["URL"].Plaintext);
      } else {
        // String.Replace changes every occurrence. For example, ".../Course.aspx?p=1" becomes
        // "...?p=2", but "p=10" would also become "p=20".
        Response.Redirect(Request.Url.AbsoluteUri.Replace("p=1","p=2"));
      }
    }

    /// <summary>
    /// Takes sender, alias, subject and body text from the named labelling record. The recipient is
    /// the e-mail of whichever Contact object butSave_Click left in place.
    /// </summary>
    private void BuildEmail(string LoadLabellingName) {
      CULabelling.LoadByName(LoadLabellingName);

      SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
      SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
      SendMessage.Recipient = Contact.Email;
      SendMessage.RecipientAlias = "";
      SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;

      string Text = CULabelling.Fields["Text"].Plaintext;
      
      string url = Request.Url.ToString();
      int pos = url.IndexOf(".aspx");
      url = url.Substring(0, pos - 2);
      // Contact placeholders are filled in first, then [CourseID] is replaced with the id from the
      // query.
      Text = Address.ReplaceContact(Contact, Text, url, "");
      Text = Text.Replace("[CourseID]", Query.CourseID);
      SendMessage.Body = Text;

      SendMessage.Send();

    }

    /// <summary>
    /// "0" from the lookup means the contact has no link to this course yet.
    /// </summary>
    private void checkCourseContact() {
      string courseContactId = Course.checkCourseContact(Convert.ToInt32(Query.CourseID), Convert.ToInt32(Contact.ContactID));
      if (courseContactId == "0") {SaveCourseContact();}
    }

    /// <summary>
    /// Converts the posted interval and hour values with Convert.ToInt32, so an empty or
    /// non-numeric selection throws FormatException. LastSend is stamped with the current server
    /// time.
    /// </summary>
    private void SaveCourseContact() {
      Course.ContactID = Convert.ToInt32(Contact.ContactID);

      Course.IntervalContact = Convert.ToInt32(IntervalDropDown.SelectedValue);
      Course.HourContact = Convert.ToInt32(HourDropDown.SelectedValue);
      Course.LastSend = System.DateTime.Now;

      Course.saveCourseContact();
    }

    /// <summary>
    /// Hides or shows the interval and hour inputs from the course's flags. Both lists are filled
    /// with active entries in the current language, and the course's own defaults are preselected.
    /// </summary>
    private void SetCourse() {
      IntervalDiv.Visible = Course.IntervalVisible;
      HourLi.Visible = Course.HourVisible;

      fillCourseDropDown(IntervalDropDown,
        "SELECT interval_id AS id, description AS text " +
        "FROM   NL_COURSE_INTERVAL " +
        "WHERE  (status = 1) AND (fk_language_id = " + Convert.ToInt32(Language) + ") " +
        "ORDER BY interval_id");
      
      fillCourseDropDown(HourDropDown,
        "SELECT hour_id AS id, description AS text " +
        "FROM   NL_COURSE_HOUR " +
        "WHERE  (status = 1) AND (fk_language_id = " + Convert.ToInt32(Language) + ") " +
        "ORDER BY hour_id");

      // The selection is cleared before the course default is selected, for the same
      // single-selection reason as in setHiddenFields. A default value that is not in the list
      // makes FindByValue return null and throws.
      IntervalDropDown.SelectedIndex = -1;
      IntervalDropDown.Items.FindByValue(Course.IntervalCourse.ToString()).Selected = true;

      HourDropDown.SelectedIndex = -1;
      HourDropDown.Items.FindByValue(Course.HourCourse.ToString()).Selected = true;
      
    }

    /// <summary>
    /// The SELECT statements alias their columns as "id" and "text" to match the bound fields.
    /// DataBind reads the whole reader before Close releases it.
    /// </summary>
    private void fillCourseDropDown(DropDownList ddl, string sqlString) {
      System.Data.SqlClient.SqlDataReader reader = Renmenex.Contact.DB.GetReader(sqlString); // get the datareader
      ddl.DataValueField = "id";
      ddl.DataTextField = "text";
      ddl.DataSource = reader;
      ddl.DataBind();
      reader.Close(); // close reader
    }

    /// <summary>
    /// Copies every form input onto Contact, whether or not its row is visible. Hidden rows
    /// contribute their empty text or their default drop-down selection.
    /// </summary>
    private void setContact() {
      Contact.SalutationID = ddlSalutationID.SelectedValue;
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
      Contact.ContactStatus = "3";
      if(Address.GetOptInMode(Convert.ToInt32(this.Query.FormID)) == "2"){
          Contact.ContactStatus = "2";}
      if (Address.GetOptInMode(Convert.ToInt32(this.Query.FormID)) == "3") {
          Contact.ContactStatus = "2";
      }
      // A generated password is always set first; one the user typed replaces it.
      Contact.Password = Address.getPassword();
      if (txbPassword.Text != string.Empty) {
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
      Contact.Username = Contact.Username;
      Contact.IP = Request.UserHostAddress;

    }

    /// <summary>
    /// Binds each drop-down to a source filtered by the current language code. The language,
    /// employee-number and mail-format sources take no language code. Runs only on the first
    /// request.
    /// </summary>
    private void InitLists() {
      int languagecode = Convert.ToInt32(Language);
      CULanguages.Load(0);
      ddlLanguageID.DataSource = CULanguages;
      ddlLanguageID.DataBind();
      ddlCountryCode.DataSource = new Contact.Countries(languagecode, false) ;
      ddlCountryCode.DataBind();
      ddlTitleID.DataSource = new Contact.Titles(languagecode, false) ;
      ddlTitleID.DataBind();
      ddlSalutationID.DataSource = new Contact.Salutations(false, languagecode) ;
      ddlSalutationID.DataBind();
      ddlPositionID.DataSource = new Contact.Positions(languagecode, false) ;
      ddlPositionID.DataBind();
      ddlJobID.DataSource = new Contact.Jobs(languagecode, false) ;
      ddlJobID.DataBind();
      ddlBranchID.DataSource = new Contact.Branches(languagecode, false) ;
      ddlBranchID.DataBind();
      ddlEmployeeID.DataSource = new Contact.EmployeeNumbers() ;
      ddlEmployeeID.DataBind();
      ddlDepartementID.DataSource = new Contact.Departments(languagecode, false) ;
      ddlDepartementID.DataBind();
      ddlSexID.DataSource = new Contact.Sexes(languagecode, false) ;
      ddlSexID.DataBind();
      ddlMaritalStatusID.DataSource = new Contact.MaritalStates(languagecode, false) ;
      ddlMaritalStatusID.DataBind();
      ddlMailFormatID.DataSource = new Contact.MailFormats(false);
      ddlMailFormatID.DataBind();
      ddlRegion.DataSource = new Contact.Regions(languagecode, false) ;
      ddlRegion.DataBind();
      ddlDistrict.DataSource = new Contact.Districts(languagecode, false) ;
      ddlDistrict.DataBind();
      ddlSupplement1.DataSource = new Contact.Supplements(languagecode, false, 1) ;
      ddlSupplement1.DataBind();
      ddlSupplement2.DataSource = new Contact.Supplements(languagecode, false, 2) ;
      ddlSupplement2.DataBind();
      ddlSupplement3.DataSource = new Contact.Supplements(languagecode, false, 3) ;
      ddlSupplement3.DataBind();
      ddlSupplement4.DataSource = new Contact.Supplements(languagecode, false, 4) ;
      ddlSupplement4.DataBind();
    }

    #region Web Form Designer generated code
    /// <summary>
    /// Calls the empty InitializeComponent and then base.OnInit, so the base class init still runs
    /// before Page_Load.
    /// </summary>
    override protected void OnInit(EventArgs e) {
      //
      // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
      // 
      InitializeComponent();
      base.OnInit(e);
    }
		
    /// <summary>
    /// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
    /// nicht mit dem Code-Editor geändert werden.
    /// </summary>
    private void InitializeComponent() {    
    }
    #endregion


    /// <summary>
    /// LangFormName lists checkbox names in brackets. For example, "[12_a][15_b]" splits on "]"
    /// into "[12_a" and "[15_b", and removing "[" gives "12_a" and "15_b". The posted value of each
    /// name decides whether topic 12 or 15 is added or removed.
    /// </summary>
    private void GetCheckedValue() {
      string[] LangFormNameArr = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries) ;

            // Normalizes the list to the ",id,id," shape. An empty value becomes ",", and "5,7"
            // becomes ",5,7,".
            if (!CatTopicID.EndsWith(","))
                CatTopicID += ",";

            if (!CatTopicID.StartsWith(","))
                CatTopicID = "," + CatTopicID;



      foreach (string InfoLangArrCheckbox in LangFormNameArr) {
        string CheckboxName = InfoLangArrCheckbox.Replace("[", "");
        string checkboxValue=Utility.GetFormRequest(CheckboxName, "");
        // Only the part before the first underscore is used as the topic id. For example, "12_a"
        // gives "12".
        string[] CatTopicArr=CheckboxName.Split(new char[] {'_'});

              


        if (checkboxValue != string.Empty) {
                    // Adds the id only if ",12," is not already present, so the id appears once.
                    if (CatTopicID.IndexOf("," + CatTopicArr[0] + ",") <0)
                        CatTopicID = CatTopicID + CatTopicArr[0] + ",";
                            // The dictionary keeps one value per topic. A later checked box for
                            // the same topic replaces the earlier one instead of making Add throw
                            // on a duplicate key.
                            if (languageCheckedList.ContainsKey(CatTopicArr[0]))
                                languageCheckedList.Remove(CatTopicArr[0]);

                            languageCheckedList.Add(CatTopicArr[0], checkboxValue);
        
        } else {
                    // Removes the id only if no checked box for that topic was seen earlier in the
                    // loop. For example, ",5,12,7," becomes ",5,7,".
                    if (CatTopicID.IndexOf("," + CatTopicArr[0] + ",") >= 0 && !languageCheckedList.ContainsKey(CatTopicArr[0]))
                        CatTopicID = CatTopicID.Replace("," + CatTopicArr[0] + ",", ",");
                }

            }
        }
    }
}
