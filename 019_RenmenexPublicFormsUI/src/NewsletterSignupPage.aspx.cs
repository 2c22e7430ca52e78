/*
 * Processes a posted newsletter signup form and renders a page that carries the posted fields
 * along. Page_Load reads the form ID from the query string and the email, category choices and
 * language from the posted form. GetCheckedValue normalizes CatTopicID and fills
 * languageCheckedList, which PublicCategories shares. When the request is not a postback of this
 * page, a new address becomes a contact built from mapped form fields, or an existing contact's
 * categories are updated. In either case the opt-in mail may be sent. The labels, the same-host
 * RedirectURL and RedirectContent, a string of hidden inputs, are exposed as protected fields.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Reflection;

using Renmenex.Contact;
using DB = Renmenex.Contact.DB;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;



namespace Renmenex.PublicForms.UI {
    //PublicForms.UI::NewsletterSignupPage()
    public class NewsletterSignupPage : System.Web.UI.Page {

        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();
        private PublicCategories PublicCategories = new PublicCategories();

        /// <summary>
        /// Keyed by category ID (the input name's part before '_'), with the posted value of that
        /// input as the value. PublicCategories receives this same dictionary instance.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();

        protected ContentUpdate.Language CULanguage;
        protected ContentUpdate.Field CULabelling;
        protected Contact.Contact Contact;
        protected DataSet DSFormularField;
        protected DataSet DSFieldValue;
        protected DataSet DSFormularToPath;
        protected DataSet DSCompareFields;
        protected DataSet DSEmail;
        protected DataSet DSContact;
        protected DataSet DSOrgin;
        protected DataSet DSForm;
        protected DataSet DSEmailTest;
        protected DataSet DSCPTest;
        protected DataSet DSCPTyp;
        protected DataSet DSCPTestSave;
        protected DataSet DSSettings;
        protected System.Web.UI.UserControl OptInOut1;

        protected string Language;
        protected string FormID;
        protected string TitleLabel;
        protected string IntroLabel;
        protected string RedirectURL;
        protected string RedirectContent;
        protected string SubmitButton;
        protected string UserEmail;
        protected LinkButton LinkButton1;
        protected string UserID;
        protected bool NLEntry;
        protected string CatTopicID;

        protected string LangFormName;
        protected HtmlHead head;

        protected void Page_Load(object sender, EventArgs e) {

            Contact = new Contact.Contact();
            CULanguage = new ContentUpdate.Language();
            CULabelling = new ContentUpdate.Field();

            // A missing "fi" gives form ID "1", which is later converted to int for the
            // visible-field and opt-in lookups.
            FormID = Utility.GetQueryString("fi", "1");
            CatTopicID = this.Utility.GetFormRequest("CatTopicID", "");
            LangFormName = this.Utility.GetFormRequest("LangFormName", "");

            // This has to precede category saving, since it rewrites CatTopicID as a comma-wrapped
            // list and fills languageCheckedList.
            this.GetCheckedValue();

            PublicCategories.LanguageCheckedList = this.languageCheckedList;

            UserEmail = Utility.GetFormRequest("Email", "");

            NLEntry = false;

            // Any posted "newsletter" key, even with an empty value, counts as a newsletter entry.
            if (Request.Form["newsletter"] != null) {
                NLEntry = true;
            }
            // The posted LanguageID is used here because a new address has no stored contact to
            // take a language from.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetFormRequest("LanguageID", "")));
            CULabelling.LoadByName("user_reg_redirect");

            // These values land in protected fields rather than being set on controls here.
            Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleLabel = CULabelling.Fields["TitleLabel"].Value;
            IntroLabel = CULabelling.Fields["IntroLabel"].Value;
            SubmitButton = CULabelling.Fields["SubmitButton"].Value;
            RedirectURL = Utility.GetFormRequest("redirect", CULabelling.Fields["URL"].Value);
            Uri redirectTarget;
            // A relative redirect resolves against the current URL and keeps its host. A target on
            // another host, or one that cannot be parsed, falls back to the labelling URL.
            if (!Uri.TryCreate(Request.Url, RedirectURL, out redirectTarget) || !string.Equals(redirectTarget.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase))
                RedirectURL = CULabelling.Fields["URL"].Value;

            if (!Page.IsPostBack) {



                // "0" from GetContactID is taken to mean the email has no contact. A new contact
                // is created only in that case and only when NLEntry is set.
                if (Address.GetContactID(UserEmail) == "0") {
                    if (NLEntry) {
                        // Configured compare fields send every posted key through compareFields
                        // after Source is set to empty.
                        if (Address.getCompareFormFields(FormID) != false) {
                            fillContactFields("Source", "");
                            for (int i = 0; i < Request.Form.Count; i++) {
                                compareFields(Request.Form.AllKeys[i], Request.Form[i], FormID);
                            }
                        } else {
                            // Vergleich nicht an, weil keine Felder eingerichtet sind
                            List<String> formFields = new List<String>();
                            foreach (DataRow row in new Formfield().VisibleFields(Convert.ToInt32(FormID)).Tables[0].Rows)
                                formFields.Add(row["formfield"].ToString());
                            // Posted names lose their "WebGenerate1:" prefix and are applied only
                            // when they name a visible field of the form and are not one of the
                            // internal contact fields.
                            for (int i = 0; i < Request.Form.Count; i++) {
                                String formField = Request.Form.AllKeys[i].Replace("WebGenerate1:", "");
                                if (formFields.Contains(formField) && !IsInternalContactField(formField)) {
                                    fillContactFields(formField, Request.Form[i]);
                                }
                            }
                        }

                        // Set after the form values, so these four properties always end up with
                        // these fixed values for a new contact.
                        fillContactFields("ContactStatus", "3");
                        fillContactFields("ContactTypeID", "1");
                        fillContactFields("Code", Address.getCode());
                        fillContactFields("TestRecipient", "0");
                        Contact.Save();
                        // Reloading by email after Save gives the contact the ContactID that
                        // saveCategories needs.
                        UserID = Address.GetContactID(UserEmail);
                        Contact.Load(UserID);

                        if (this.Contact.ContactID != "") {
                            this.PublicCategories.saveCategories(this.CatTopicID, this.Contact.ContactID);
                        }

                        // Only the contact's opt-in mail is sent here, and only when the form's
                        // opt-in mode is "1" and CheckUserCategoriesOptIn returns false.
                        if (Address.GetOptInMode(Convert.ToInt32(FormID)) == "1") {
                            if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID) == false) {
                                BuildEmail();
                            }
                        }
                    }
                } else {
                    // An existing address gets its categories saved only when
                    // CheckUserCategoriesOptIn returns true.
                    if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID)) {
                        if (Address.GetContactID(UserEmail) != "0") {
                            this.Contact.Load(Address.GetContactID(UserEmail));
                            this.PublicCategories.saveCategories(this.CatTopicID, this.Contact.ContactID);


                            if (Address.GetOptInMode(Convert.ToInt32(FormID)) == "1") {
                                if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID) == false) {
                                    BuildEmail();
                                }
                            }
                        }
                    }
                }
            }
            // This runs on every request. Each posted field except "submit" (case-insensitive)
            // becomes a hidden input, with both name and value HTML-encoded. For example, a value
            // a"b is written as a&quot;b, so it cannot end the attribute.
            for (int i = 0; i < Request.Form.Count; i++) {
                if (Request.Form.AllKeys[i].ToString().ToLower() != "submit") {
                    RedirectContent += "<input type=\"hidden\" name=\"" + HttpUtility.HtmlEncode(Request.Form.AllKeys[i]) + "\" value=\"" + HttpUtility.HtmlEncode(Request.Form[i]) + "\">";
                }
            }


        }





        //PublicForms.UI::compareFields(System.String,System.String,System.String)
        private void compareFields(String FieldName, String FieldValue, String FormularID) {
            // Finds the one NL_FORMULARFIELDS row for this form whose formularCompany equals the
            // posted name. When fk_field_id is "0", the value is set on the property named by
            // formularNewsletterPro. Otherwise the first value_intern found for that value_extern
            // in NL_FORMULARFILEDSVALUE is set instead.
            String NLField = "";
            String NLfieldID = "";

            List<SqlParameter> oParameterList = new List<SqlParameter>();
            oParameterList.Add(new SqlParameter("@FormularID", FormularID));
            oParameterList.Add(new SqlParameter("@FieldName", FieldName));
            DSFormularField = DB.ExecuteDataset("SELECT * FROM NL_FORMULARFIELDS WHERE (fk_formularID = @FormularID ) AND (formularCompany = @FieldName)", oParameterList.ToArray());

            // A field with no mapping row, or with more than one, is ignored, so the loop reads a
            // single row.
            if (DSFormularField.Tables[0].Rows.Count == 1) {
                for (int i = 0; i < DSFormularField.Tables[0].Rows.Count; i++) {
                    NLField = DSFormularField.Tables[0].Rows[i]["formularNewsletterPro"].ToString();
                    NLfieldID = DSFormularField.Tables[0].Rows[i]["fk_field_id"].ToString();
                }
                if (NLfieldID == "0") {
                    fillContactFields(NLField, FieldValue);
                } else {
                    List<SqlParameter> oParameterList2 = new List<SqlParameter>();
                    oParameterList2.Add(new SqlParameter("@fieldID", NLfieldID));
                    oParameterList2.Add(new SqlParameter("@FieldValue", FieldValue));
                    DSFieldValue = DB.ExecuteDataset("SELECT value_intern FROM NL_FORMULARFILEDSVALUE WHERE (field_id = @fieldID ) AND (value_extern = @FieldValue )", oParameterList2.ToArray());

                    fillContactFields(NLField, DSFieldValue.Tables[0].Rows[0]["value_intern"].ToString());
                }
            }
        }
        //PublicForms.UI::fillContactFields(System.String,System.String)
        private void fillContactFields(String DBField, String FieldValue) {
            // Reflection sets the named Contact property to the string. Any exception, such as for
            // an unknown property, is caught and ignored, leaving the contact unchanged for that
            // field.
            try {
                Contact.GetType().InvokeMember(DBField, BindingFlags.SetProperty, null, Contact, new object[] { FieldValue });
            } catch {
            }
        }

        /// <summary>
        /// Names the properties that the signup code sets itself, so posted form fields cannot
        /// supply them. The comparison ignores case, so "contactid" or "CODE" also return true.
        /// </summary>
        private static bool IsInternalContactField(String DBField) {
            foreach (String f in new String[] { "ContactID", "ContactStatus", "ContactTypeID", "Code", "TestRecipient" }) {
                if (String.Equals(f, DBField, StringComparison.OrdinalIgnoreCase)) return true;
            }
            return false;
        }


        //PublicForms.UI::BuildEmail()
        private void BuildEmail() {
            // Always loads the fixed "user_reg_mail" set and sends to the contact's own email.
            // RedirectURL and the labels were read earlier, so reloading CULabelling does not
            // change them.
            CULabelling.LoadByName("user_reg_mail");
            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
            SendMessage.Recipient = Contact.Email;
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;
            String Text = CULabelling.Fields["Text"].Plaintext;
            // Drops everything from two characters before ".aspx". For example,
            // ".../forms/xy.aspx?fi=1" yields ".../forms/", the base URL passed to ReplaceContact.
            String CurrURL = Request.Url.ToString();
            int Pos = CurrURL.IndexOf(".aspx");
            CurrURL = CurrURL.Substring(0, Pos - 2);
            SendMessage.Body = Address.ReplaceContact(Contact, Text, CurrURL, "");
            SendMessage.Send();
        }

        private void GetCheckedValue() {
            // LangFormName holds bracketed names, such as "[12_a][15_b]", which split into "12_a"
            // and "15_b". Each is read as a form input, and the part before '_' is its category
            // ID.
            String[] LangForms = this.LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // The comma wrapping makes the IndexOf tests below match whole IDs only. For example,
            // "12,15" becomes ",12,15,", and an empty value becomes ",".
            if (!this.CatTopicID.EndsWith(",")) this.CatTopicID += ",";
            if (!this.CatTopicID.StartsWith(",")) this.CatTopicID = "," + this.CatTopicID;
            foreach (String k in LangForms) {
                String langInput = k.Replace("[", "");
                string v = this.Utility.GetFormRequest(langInput, "");

                String[] caLa = langInput.Split('_');
                // A filled input adds its ID to CatTopicID if absent and replaces any stored value
                // for that ID. An empty input removes the ID unless an earlier input already
                // checked it. Trace: with "[12_a][12_b]" and only 12_b filled, 12 is removed and
                // then added back, with 12_b's value stored.
                if (v != String.Empty) {

                    if (this.CatTopicID.IndexOf("," + caLa[0] + ",") < 0)
                        this.CatTopicID += caLa[0] + ",";
                    if (this.languageCheckedList.ContainsKey(caLa[0]))
                        this.languageCheckedList.Remove(caLa[0]);
                    this.languageCheckedList.Add(caLa[0], v);
                } else {

                    if (this.CatTopicID.IndexOf("," + caLa[0] + ",") >= 0 && !this.languageCheckedList.ContainsKey(caLa[0]))
                        this.CatTopicID = this.CatTopicID.Replace("," + caLa[0] + ",", ",");

                }
            }

        }
    }
}
