/*
 * Builds a profile page for one contact whose visible section is chosen by the "p" query value.
 * Page_Load ensures a CUSessionState object exists, takes the form id from a newsletter delivery,
 * a notification delivery or the "fi" value, and loads the contact under a read-permission check
 * except on pages 9 and 11. It redirects to er.aspx when there is no form id or the form is
 * inactive, and forces page "12" when the form needs a login the session lacks. Each section loads
 * its label set by a name ending in the form id, configures one user control, and UserInfo builds
 * the side navigation links.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Obj = Renmenex.ContentUpdate.Obj;
using Renmenex.Contact;
using Renmenex.SessionState;
using Renmenex.Utility;
using Renmenex.Notification;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Both Page_Load and SaveAddressCategory_Click read the CUSessionState object kept under the
    /// "CUSessionState" session key; Page_Load creates it when missing.
    /// </summary>
    public class nlpro : System.Web.UI.Page
    {
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        /// <summary>
        /// Culture string set once from the "ln" value; it is not recomputed when the contact's
        /// language later replaces CULabelling.LanguageCode.
        /// </summary>
        public string CurrentLanguage = string.Empty;
        /// <summary>
        /// Label container reused for many LoadByName calls per request; the code reads fields
        /// right after each load, so which set a later read sees depends on the order of the loads.
        /// </summary>
        protected Field CULabelling;
        /// <summary>
        /// Loaded from a delivery object id only so its "FormID" property can be read.
        /// </summary>
        protected Obj CUNewsletter;
        protected Language CULanguage;
        protected Contact.Contact Contact;
        /// <summary>
        /// Result of CheckContactPermission; stays null on pages 9 and 11, which skip that check.
        /// </summary>
        protected string ContactID;

        /// <summary>
        /// Form id as text, appended to every label name and parsed with Convert.ToInt32, so it
        /// must hold an integer once it is not empty.
        /// </summary>
        protected string FormIDLabel;
        protected string NLDeliveryID;
        /// <summary>
        /// Only assigned when the "nd" value fails CheckNewsletterDeliveryID; otherwise it stays
        /// null and is passed on as null.
        /// </summary>
        protected string NotificationDeliveryID;
        /// <summary>
        /// Raw "ch" query value, read only on pages other than 9 and 11; it is handed to the
        /// address and password controls and URL-encoded into every navigation link.
        /// </summary>
        protected string _aContactHash;
        protected string CatTopicID;

        /// <summary>
        /// Comma-split value of the CatSaveMandatoryFormField setting; stays null when the settings
        /// table has no such row.
        /// </summary>
        private string[] CatSaveMandatoryFormField;
        protected Contact.Labelling DBLabelling;
        /// <summary>
        /// Taken from whichever label set was loaded last in Page_Load.
        /// </summary>
        private string Required;

        protected HtmlHead head;
        protected HtmlLink FormStyle;
        protected Literal Favicon;
        protected HtmlGenericControl LogoLabel;
        protected HtmlAnchor LogoUrl;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleH1;
        protected HtmlGenericControl IntroH2;
        protected NLAddress NLAddress1;
        protected NLProfilLogin NLProfilLogin1;
        protected NLCategories NLCategories1;
        protected NLDischarge NLDischarge1;
        protected NLDisclaimer NLDisclaimer1;
        protected NLForward NLForward1;
        protected NLPassword NLPassword1;
        protected NLPasswordForgotten NLPasswordForgotten1;
        protected NLProfilLink NLProfilLink1;
        protected NLConfirmation NLConfirmation1;
        protected NLOneClickUnsubscribe NLOneClickUnsubscribe1;
        protected Button SaveAddressCategory;
        protected Button CancelAddressCategory;
        protected HtmlGenericControl divContentRight;
        protected HtmlGenericControl InfoTitleLabel;
        protected HtmlGenericControl AddressLabel;
        protected HtmlGenericControl NaviTitleLabel;
        protected HtmlGenericControl AddressLi;
        protected HtmlAnchor AddressLink;
        protected HtmlGenericControl CategoriesLi;
        protected HtmlAnchor CategoriesLink;
        protected HtmlGenericControl UnsubscribeLi;
        protected HtmlAnchor UnsubscribeLink;
        protected HtmlGenericControl UnsubscribeCategoryLi;
        protected HtmlAnchor UnsubscribeCategoryLink;
        protected HtmlGenericControl UnsubscribeNewsletterLi;
        protected HtmlAnchor UnsubscribeNewsletterLink;
        protected HtmlGenericControl DisclaimerLi;
        protected HtmlAnchor DisclaimerLink;
        protected HtmlGenericControl ForwardLi;
        protected HtmlAnchor ForwardLink;
        protected HtmlGenericControl PasswordLi;
        protected HtmlAnchor PasswordLink;
        protected HtmlGenericControl FooterDiv;
        protected HtmlGenericControl FooterLabel;
        protected HtmlGenericControl FooterLinks;

        /// <summary>
        /// Label name prefix for the one-click unsubscribe section; Page_Load (page "98") and
        /// UserInfo (the Activate switch) both append the form id to it.
        /// </summary>
        private string OneClickUnsubscribeKey = "nl_discharge_H_";

        #region WebForm_Events

        protected void Page_Load(object sender, System.EventArgs e)
        {

            // Must run before the cast further down, which reads _LoginBeforeEnter and would throw
            // on a missing session object.
            if (Session["CUSessionState"] == null)
            {
                CUSessionState CUState = new CUSessionState();
                Session["CUSessionState"] = CUState;
            }


            Contact = new Contact.Contact();
            CULanguage = new Language();
            CULabelling = new Field();
            CUNewsletter = new Obj();

            // A missing "p" gives "1", which no case lists, so it lands in the default address
            // section.
            string Page = Utility.GetQueryString("p", "1");
            // Convert.ToInt32 throws a FormatException when "ln" is not numeric.
            int LanguageCode = Convert.ToInt32(Utility.GetQueryString("ln", UtilCommon.GetDefaultLanguage().ToString()));


            UtilityCheck.CheckURL();

            CULabelling.LanguageCode = LanguageCode;
            CurrentLanguage = Utility.GetLanguageCulture(CULabelling.LanguageCode);

            NLDeliveryID = Utility.GetQueryString("nd", "0");

            // Form id priority: a valid "nd" wins, then a "nod" that maps to a non-zero object id,
            // then the plain "fi" value. For example, nd invalid, nod mapping to object 0 and fi=3
            // gives FormIDLabel "3".
            if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
            {
                CUNewsletter.LanguageCode = CULabelling.LanguageCode;
                CUNewsletter.Load(Utility.GetNLDeliveryObjID(NLDeliveryID));

                FormIDLabel = CUNewsletter.Properties["FormID"].Value;
            }
            else
            {
                NotificationDeliveryID = Utility.GetQueryString("nod", "0");
                int iNotificationDeliveryObjID = Utility.GetNotificationDeliveryObjID(NotificationDeliveryID);
                if (iNotificationDeliveryObjID != 0) { 
                    CUNewsletter.LanguageCode = CULabelling.LanguageCode;
                    CUNewsletter.Load(iNotificationDeliveryObjID);
                    FormIDLabel = CUNewsletter.Properties["FormID"].Value;
                }
                else {
                    // Falls back to an empty string when "fi" is absent, which leads to the
                    // redirect below.
                    FormIDLabel = Utility.GetQueryString("fi", "");
                }
            }

            // Pages "9" and "11" skip the permission check and contact load, so Contact stays as
            // newly constructed and those sections receive no contact id.
            if (!Page.Equals("9") && !Page.Equals("11"))
            {
                ContactID = UtilityCheck.CheckContactPermission(Utility.GetQueryString("ci", "0"), Utility.GetQueryString("co", ""), Permission.read, FormIDLabel);
                Contact.Load(ContactID);

                // Switches the label language to the contact's active language, so after this the
                // contact's setting beats the "ln" value.
                CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));

                _aContactHash = Utility.GetQueryString("ch", "");
            }

            // Response.Redirect(string) ends the response, so the rest of Page_Load does not run
            // after either redirect.
            if (FormIDLabel == string.Empty)
            {
                Response.Redirect("er.aspx");
            }
            else
            {
                if (!UtilityCheck.CheckFormActive(Convert.ToInt32(FormIDLabel)))
                {
                    Response.Redirect("er.aspx");
                }
            }


            CUSessionState _session = (CUSessionState)this.Session["CUSessionState"];

            string sProfilID = "";
            // Reads whether this form needs a login before the profile can be used and stores that
            // flag in the session object.
            _session._LoginBeforeEnter = CUDBUtility.__GetLoginBeforeUseProfil(Convert.ToInt32(FormIDLabel), out sProfilID);
            this.Session["CUSessionState"] = _session;
            // Only forms that need a login, seen by a session that is not logged in, get here.
            if ((_session._LoginBeforeEnter != false) && (_session._Login != true))
            {
                // Every listed page keeps its value; any other, including the default "1" and the
                // combined "10", becomes the login page "12". For example, p=10 on such a form
                // shows the login section.
                switch (Page)
                {
                    case "2": // Profilkategorien
                    case "3": // Newsletter abmelden
                    case "4": // Haftungsausschluss
                    case "5": // weiterempfehlen
                    case "6": // Profil abmelden
                    case "7": // Newsletter abmelden
                    case "8": // Passwort ändern
                    case "9": // Passwort vergessen
                    case "11": // Profillink
                    case "99": // Bestätigung
                    case "98": // OneClickUnsubscribeKey
                        break;
                    default:
                        Page = "12";
                        break;
                }
            }

            // The common label set supplies title, footer, stylesheet, favicons and logo for every
            // section.
            CULabelling.LoadByName("nl_common_A_" + FormIDLabel);
            this.Page.Title = CULabelling.Fields["TitleLabel"].Value;
            FooterLabel.InnerHtml = CULabelling.Fields["FooterLabel"].Value;

            FooterLinks.InnerHtml = Utility.BuildFooterNavLink(CULabelling.ObjectSets["LinkList"]);

            FormStyle.Href = CULabelling.Fields["FormStyle"].Value;

            // Appends one link tag per container in the favicon list.
            foreach (Container FaviconList in CULabelling.ObjectSets["FaviconList"].Containers)
            {
                Favicon.Text += string.Format(@"<link rel=""icon"" href=""{0}"" sizes=""{1}"" />", FaviconList.Fields["Icon"].Value, FaviconList.Fields["Size"].Value);
            }

            // With no logo configured the whole logo element is hidden rather than rendered empty.
            if (CULabelling.Fields["Logo"].Value != string.Empty)
            {
                LogoUrl.HRef = CULabelling.Links["LogoURL"].Url;
                LogoUrl.Target = CULabelling.Links["LogoURL"].Properties["Target"].Value;
                LogoUrl.InnerHtml = string.Format(@"<img src=""{0}"" alt=""{1}"" />", CULabelling.Fields["Logo"].Value, CULabelling.Links["LogoURL"].Properties["Description"].Value);

            }
            else
            {
                LogoLabel.Visible = false;
            }


            // Each case loads its own label set and passes language, form id, delivery ids and
            // contact id to one control before showing it.
            switch (Page)
            {
                case "2":
                    CULabelling.LoadByName("nl_categories_A_" + FormIDLabel);
                    NLCategories1.FormLang = CULabelling.LanguageCode;
                    NLCategories1.FormLabel = FormIDLabel;
                    NLCategories1.NLDeliveryID = NLDeliveryID;
                    NLCategories1.NotificationDeliveryID = NotificationDeliveryID;
                    NLCategories1.ContactID = Contact.ContactID;
                    NLCategories1.Visible = true;
                    break;

                case "3":
                    CULabelling.LoadByName("nl_discharge_A_" + FormIDLabel);
                    NLDischarge1.FormLang = CULabelling.LanguageCode;
                    NLDischarge1.FormLabel = FormIDLabel;
                    NLDischarge1.NLDeliveryID = NLDeliveryID;
                    NLDischarge1.NotificationDeliveryID = NotificationDeliveryID;
                    NLDischarge1.ContactID = Contact.ContactID;
                    NLDischarge1.Visible = true;
                    break;


                case "4":
                    CULabelling.LoadByName("nl_disclaimer_A_" + FormIDLabel);
                    NLDisclaimer1.FormLang = CULabelling.LanguageCode;
                    NLDisclaimer1.FormLabel = FormIDLabel;
                    NLDisclaimer1.NLDeliveryID = NLDeliveryID;
                    NLDisclaimer1.NotificationDeliveryID = NotificationDeliveryID;
                    NLDisclaimer1.ContactID = Contact.ContactID;
                    NLDisclaimer1.Visible = true;
                    break;

                case "5":
                    CULabelling.LoadByName("nl_forward_A_" + FormIDLabel);
                    NLForward1.FormLang = CULabelling.LanguageCode;
                    NLForward1.FormLabel = FormIDLabel;
                    NLForward1.NLDeliveryID = NLDeliveryID;
                    NLForward1.NotificationDeliveryID = NotificationDeliveryID;
                    NLForward1.ContactID = Contact.ContactID;
                    NLForward1.Visible = true;
                    break;

                // Pages "3", "6" and "7" set up the same discharge control with the same labels.
                case "6":

                    CULabelling.LoadByName("nl_discharge_A_" + FormIDLabel);
                    NLDischarge1.FormLang = CULabelling.LanguageCode;
                    NLDischarge1.FormLabel = FormIDLabel;
                    NLDischarge1.NLDeliveryID = NLDeliveryID;
                    NLDischarge1.NotificationDeliveryID = NotificationDeliveryID;
                    NLDischarge1.ContactID = Contact.ContactID;
                    NLDischarge1.Visible = true;
                    break;

                case "7":

                    CULabelling.LoadByName("nl_discharge_A_" + FormIDLabel);
                    NLDischarge1.FormLang = CULabelling.LanguageCode;
                    NLDischarge1.FormLabel = FormIDLabel;
                    NLDischarge1.NLDeliveryID = NLDeliveryID;
                    NLDischarge1.NotificationDeliveryID = NotificationDeliveryID;
                    NLDischarge1.ContactID = Contact.ContactID;
                    NLDischarge1.Visible = true;
                    break;

                case "8":
                    CULabelling.LoadByName("nl_password_A_" + FormIDLabel);
                    NLPassword1.FormLang = CULabelling.LanguageCode;
                    NLPassword1.FormLabel = FormIDLabel;
                    NLPassword1.NLDeliveryID = NLDeliveryID;
                    NLPassword1.NotificationDeliveryID = NotificationDeliveryID;
                    NLPassword1.ContactID = Contact.ContactID;
                    NLPassword1.ContactHash = _aContactHash;
                    NLPassword1.Visible = true;
                    break;

                // Hiding the right-hand div also stops UserInfo from running for this page.
                case "9":

                    CULabelling.LoadByName("nl_PasswordForgotten_A_" + FormIDLabel);
                    NLPasswordForgotten1.FormLang = CULabelling.LanguageCode;
                    NLPasswordForgotten1.FormLabel = FormIDLabel;
                    NLPasswordForgotten1.Visible = true;
                    divContentRight.Visible = false;
                    break;

                case "11":

                    CULabelling.LoadByName("nl_ProfilLink_A_" + FormIDLabel);
                    NLProfilLink1.FormLang = CULabelling.LanguageCode;
                    NLProfilLink1.FormLabel = FormIDLabel;
                    NLProfilLink1.Visible = true;
                    divContentRight.Visible = false;
                    break;

                // The login control gets the id string from the permission check, not
                // Contact.ContactID, and the address, categories and combined buttons are hidden.
                case "12":

                    CULabelling.LoadByName("nl_ProfilLogin_A_" + FormIDLabel);
                    NLProfilLogin1.FormLang = CULabelling.LanguageCode;
                    NLProfilLogin1.FormLabel = FormIDLabel;
                    NLProfilLogin1.ContactID = ContactID;
                    NLProfilLogin1.Visible = true;

                    NLAddress1.Visible = false;

                    NLCategories1.Visible = false;
                    SaveAddressCategory.Visible = false;
                    CancelAddressCategory.Visible = false;


                    break;
                // Combined address and categories section: the controls' own save, clear and
                // cancel buttons are hidden, and the page-level buttons handled by
                // SaveAddressCategory_Click and CancelAddressCategory_Click take their place.
                case "10":

                    CULabelling.LoadByName("nl_address_A_" + FormIDLabel);
                    NLAddress1.FormLang = CULabelling.LanguageCode;
                    NLAddress1.FormLabel = FormIDLabel;
                    NLAddress1.NLDeliveryID = NLDeliveryID;
                    NLAddress1.NotificationDeliveryID = NotificationDeliveryID;
                    NLAddress1.ContactID = Contact.ContactID;
                    NLAddress1.iShowText = 1;
                    NLAddress1.Visible = true;
                    NLAddress1.FindControl("butSave").Visible = false;
                    NLAddress1.FindControl("butClear").Visible = false;

                    CULabelling.LoadByName("nl_categories_A_" + FormIDLabel);
                    NLCategories1.FormLang = CULabelling.LanguageCode;
                    NLCategories1.FormLabel = FormIDLabel;
                    NLCategories1.NLDeliveryID = NLDeliveryID;
                    NLCategories1.NotificationDeliveryID = NotificationDeliveryID;
                    NLCategories1.ContactID = Contact.ContactID;
                    NLCategories1.bUseSession = true;
                    NLCategories1.iShowText = 1;
                    NLCategories1.Visible = true;
                    NLCategories1.FindControl("SaveButton").Visible = false;
                    NLCategories1.FindControl("CancelButton").Visible = false;

                    SaveAddressCategory.Visible = true;
                    CancelAddressCategory.Visible = true;



                    // This nl_categories_B_ load is the last one in this case, so the title and
                    // intro set after the switch read from it.
                    CULabelling.LoadByName("nl_categories_B_" + FormIDLabel);
                    SaveAddressCategory.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);
                    SaveAddressCategory.ToolTip = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SaveButton"].Value, true);
                    CancelAddressCategory.Text = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);
                    CancelAddressCategory.ToolTip = ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["CancelButton"].Value, true);
                    break;

                // Execute is called on every load of this section, postbacks included, since
                // nothing here checks IsPostBack.
                case "98":
                    CULabelling.LoadByName(OneClickUnsubscribeKey + FormIDLabel);

                    NLOneClickUnsubscribe1.Visible = true;
                    NLOneClickUnsubscribe1.DeliveryId = NLDeliveryID;
                    NLOneClickUnsubscribe1.ContactID = Contact.ContactID;
                    NLOneClickUnsubscribe1.FormLang = CULabelling.LanguageCode;
                    NLOneClickUnsubscribe1.FormLabel = FormIDLabel;

                    NLOneClickUnsubscribe1.Execute(CULabelling.LanguageCode, FormIDLabel);

                    break;

                // SaveTracking runs on every load of the confirmation section.
                case "99":
                    CULabelling.LoadByName("nl_confirmation_a_" + FormIDLabel);
                    NLConfirmation1.Visible = true;
                    NLConfirmation1.ContactID = Contact.ContactID;
                    NLConfirmation1.FormLang = CULabelling.LanguageCode;
                    NLConfirmation1.FormLabel = FormIDLabel;

                    NLConfirmation1.SaveTracking();

                    divContentRight.Visible = false;
                    break;

                // Covers "1" and any value not listed above.
                default:
                    CULabelling.LoadByName("nl_address_A_" + FormIDLabel);
                    NLAddress1.FormLang = CULabelling.LanguageCode;
                    NLAddress1.FormLabel = FormIDLabel;
                    NLAddress1.NLDeliveryID = NLDeliveryID;
                    NLAddress1.NotificationDeliveryID = NotificationDeliveryID;
                    NLAddress1.ContactID = Contact.ContactID;
                    NLAddress1.ContactHash = _aContactHash;
                    NLAddress1.Visible = true;
                    break;
            }
            // Title and intro come from whatever label set the chosen case loaded last.
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            // An empty intro label hides the heading instead of rendering an empty element.
            IntroH2.Visible = IntroH2.InnerHtml != "";

            // False only for pages "9" and "11", the cases that hide this div.
            if (divContentRight.Visible == true) { UserInfo(); }





            CatTopicID = Utility.GetFormRequest("CatTopicID", "");

            DBLabelling = new Contact.Labelling(CULabelling.LanguageCode.ToString());

            // Only the first returned row is used if the key occurs more than once.
            string strSQL = "Select cu_value From CU_SETTINGS where cu_key = 'CatSaveMandatoryFormField'";

            DataSet ds = DB.GetDataset(strSQL);
            if (ds.Tables[0].Rows.Count > 0)
            {
                // The parts are not trimmed, so the setting must list ids without spaces to match
                // in IsMandatory: "12, 13" yields " 13".
                CatSaveMandatoryFormField = ds.Tables[0].Rows[0]["cu_value"].ToString().Split(',');
            }

            Required = CULabelling.Fields["AdviceToolTipLabel"].Value;



        }

        /// <summary>
        /// Fills the contact box and the side navigation, and needs Contact, FormIDLabel,
        /// NLDeliveryID and _aContactHash already set by Page_Load.
        /// </summary>
        private void UserInfo()
        {
            CULabelling.LoadByName("nl_common_B_" + FormIDLabel);
            InfoTitleLabel.InnerHtml = CULabelling.Fields["InfoTitleLabel"].Value;
            // Contact name and email are HTML-encoded, while the label fields are inserted as raw
            // HTML.
            AddressLabel.InnerHtml = HttpUtility.HtmlEncode(this.Contact.FirstName + " " + this.Contact.SurName) + "<br />" + HttpUtility.HtmlEncode(this.Contact.Email);
            NaviTitleLabel.InnerHtml = CULabelling.Fields["NaviTitleLabel"].Value;

            // Base link ending in "p=", with separators written as "&amp;" for use inside an HTML
            // attribute. For example, code ABC, contact 5 and nd=17 give
            // "nlpro.aspx?co=ABC&amp;ci=5&amp;nd=17&amp;p=", and the address link becomes that
            // plus "1&ch=" and the encoded hash.
            string Test;
            string EncodedContactHash = HttpUtility.UrlEncode(this._aContactHash);
            // Compares with the literal "0" rather than calling CheckNewsletterDeliveryID.
            if (NLDeliveryID != "0")
            {
                Test = "nlpro.aspx?co=" + this.Contact.Code + "&amp;ci=" + this.Contact.ContactID + "&amp;nd=" + NLDeliveryID + "&amp;p=";
            }
            else
            {
                Test = "nlpro.aspx?co=" + this.Contact.Code + "&amp;ci=" + this.Contact.ContactID + "&amp;fi=" + FormIDLabel + "&amp;p=";
            }


            AddressLink.InnerHtml = CULabelling.Fields["Address"].Value;
            AddressLink.Title = AddressLink.InnerText;
            AddressLink.HRef = Test + "1&ch=" + EncodedContactHash;
            // Each link stays visible only when its Visible label is exactly "1".
            if (CULabelling.Fields["AddressVisible"].Value != "1")
            {
                AddressLi.Visible = false;
            }

            CategoriesLink.InnerHtml = CULabelling.Fields["Categories"].Value;
            CategoriesLink.Title = CategoriesLink.InnerText;
            CategoriesLink.HRef = Test + "2&ch=" + EncodedContactHash;
            if (CULabelling.Fields["CategoriesVisible"].Value != "1")
            {
                CategoriesLi.Visible = false;
            }

            UnsubscribeLink.InnerHtml = CULabelling.Fields["Unsubscribe"].Value;
            UnsubscribeLink.Title = UnsubscribeLink.InnerText;
            UnsubscribeLink.HRef = Test + "3&ch=" + EncodedContactHash;
            if (CULabelling.Fields["UnsubscribeVisible"].Value != "1")
            {
                UnsubscribeLi.Visible = false;
            }

            DisclaimerLink.InnerHtml = CULabelling.Fields["Disclaimer"].Value;
            DisclaimerLink.Title = DisclaimerLink.InnerText;
            DisclaimerLink.HRef = Test + "4&ch=" + EncodedContactHash;
            if (CULabelling.Fields["DisclaimerVisible"].Value != "1")
            {
                DisclaimerLi.Visible = false;
            }

            ForwardLink.InnerHtml = CULabelling.Fields["Forward"].Value;
            ForwardLink.Title = ForwardLink.InnerText;
            ForwardLink.HRef = Test + "5&ch=" + EncodedContactHash;
            if (CULabelling.Fields["ForwardVisible"].Value != "1")
            {
                ForwardLi.Visible = false;
            }
            else
            {
                // Forwarding additionally needs a valid newsletter delivery id, even when the
                // label enables it.
                if (!UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
                {
                    ForwardLi.Visible = false;
                }
            }

            UnsubscribeCategoryLink.InnerHtml = CULabelling.Fields["UnsubscribeCategory"].Value;
            UnsubscribeCategoryLink.Title = UnsubscribeCategoryLink.InnerText;
            UnsubscribeCategoryLink.HRef = Test + "6&ch=" + EncodedContactHash;
            if (CULabelling.Fields["UnsubscribeCategoryVisible"].Value != "1")
            {
                UnsubscribeCategoryLi.Visible = false;
            }

            // A separate Field is used so reading the one-click settings leaves CULabelling
            // holding the common B labels still needed below.
            Field OCUUnsubscribe = new Field();
            OCUUnsubscribe.LoadByName(OneClickUnsubscribeKey + FormIDLabel);
            // A missing Activate field or value property throws here; the error is logged and the
            // category-unsubscribe link keeps pointing to page 6.
            try
            {
                if (UtilCommon.IsTrue(OCUUnsubscribe.Fields["Activate"].Properties["value"].Value))
                {
                    // Reads "p" from the query again, not the local Page value that Page_Load may
                    // have changed to "12".
                    if (Utility.GetQueryString("p", "") == "98")
                    {
                        this.TitleH1.InnerHtml = OCUUnsubscribe.Fields["title"].Value;
                    }

                    // When one-click unsubscribe is active, the category-unsubscribe link goes to
                    // page 98 instead of page 6.
                    UnsubscribeCategoryLink.HRef = Test + "98&ch=" + EncodedContactHash;
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("PublicForms", ex.Message);
            }

            UnsubscribeNewsletterLink.InnerHtml = CULabelling.Fields["UnsubscribeNewsletter"].Value;
            UnsubscribeNewsletterLink.Title = UnsubscribeNewsletterLink.InnerText;
            UnsubscribeNewsletterLink.HRef = Test + "7&ch=" + EncodedContactHash;
            if (CULabelling.Fields["UnsubscribeNewsletterVisible"].Value != "1")
            {
                UnsubscribeNewsletterLi.Visible = false;
            }

            PasswordLink.InnerHtml = CULabelling.Fields["Password"].Value;
            PasswordLink.Title = PasswordLink.InnerText;
            PasswordLink.HRef = Test + "8&ch=" + EncodedContactHash;
            if (CULabelling.Fields["PasswordVisible"].Value != "1")
            {
                PasswordLi.Visible = false;
            }

        }

        /// <summary>
        /// Saves the combined page by calling the address control's and the categories control's
        /// save handlers directly, only when no login is required or the session is logged in.
        /// </summary>
        protected void SaveAddressCategory_Click(object sender, EventArgs e)
        {
            CUSessionState _session = (CUSessionState)this.Session["CUSessionState"];
            if (_session._LoginBeforeEnter == false || _session._Login == true)
            {
                //Adressdaten merken           
                NLAddress1.setObligatoryFields(true);
                // Page here is the page's own Page property, so IsValid reflects the validators
                // after the mandatory fields were set.
                if (Page.IsValid)
                {
                    NLAddress1.butSave_Click(this, null);
                    NLCategories1.SaveButton_Click(this, null);
                }
                NLAddress1.setObligatoryFields(true);
            }
        }

        /// <summary>
        /// Exact, case-sensitive lookup of a topic id in the configured mandatory list. Page_Load
        /// must have filled the list first, because Array.IndexOf throws on a null array.
        /// </summary>
        private bool IsMandatory(string strCatTopicID)
        {
            return (System.Array.IndexOf(CatSaveMandatoryFormField, strCatTopicID) >= 0);
        }

        /// <summary>
        /// Sends the visitor to the categories section, page 2, with only co, ci, nd and fi carried
        /// over, so ch, ln and nod are not. For example,
        /// "…/nlpro.aspx?p=10&amp;co=X&amp;ci=5&amp;fi=3" becomes
        /// "…/nlpro.aspx?p=2&amp;co=X&amp;ci=5&amp;fi=3".
        /// </summary>
        protected void CancelAddressCategory_Click(object sender, EventArgs e)
        {
            string strUrl = Request.Url.AbsoluteUri;
            // Requires a "?" in the URL; without one IndexOf returns -1 and Substring throws.
            strUrl = strUrl.Substring(0, strUrl.IndexOf("?")) + "?";
            strUrl += "p=2";

            strUrl += CreateParameterStringFromRequestParameter("co");
            strUrl += CreateParameterStringFromRequestParameter("ci");
            strUrl += CreateParameterStringFromRequestParameter("nd");
            strUrl += CreateParameterStringFromRequestParameter("fi");

            Response.Redirect(strUrl);
        }

        /// <summary>
        /// Returns "&amp;name=value" for a parameter present in the query string, or an empty
        /// string when it is absent.
        /// </summary>
        private string CreateParameterStringFromRequestParameter(string requestParamIdentifier)
        {
            // QueryString returns the decoded value, which is appended below without encoding it
            // again.
            string requestParamValue = Request.QueryString[requestParamIdentifier];

            if (requestParamValue != null)
            {

                return "&" + requestParamIdentifier + "=" + requestParamValue;
            }

            return "";

        }

        # endregion WebForm_Events
    }
}
