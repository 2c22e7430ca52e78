/*
 * Processes a posted newsletter signup form and then sends the browser onward without rendering
 * content of its own. Page_Load reads the form ID from the query string, and reads the email,
 * category choices and language from the posted form. GetCheckedValue normalizes CatTopicID and
 * fills languageCheckedList, which PublicCategories then shares. When the request is not a
 * postback of this page, it either creates a contact or updates an existing contact's categories,
 * sends mails and may enroll a course. compareFields, fillContactFields and BuildEmail all work on
 * the single Contact field. Finally the posted fields may be forwarded by POST to another URL,
 * followed by a redirect.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Text;
using System.IO;
using System.Net;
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
    //PublicForms.UI::NewsletterPostRedirectPage()
    public class NewsletterPostRedirectPage : System.Web.UI.Page {

        private Address Address = new Address();
        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();
        private PublicCategories PublicCategories = new PublicCategories();
        private Utility Utility = new Utility();

        /// <summary>
        /// Maps a category ID, which is the part of a language input name before the first '_', to
        /// that input's posted value. The same instance is handed to PublicCategories, so entries
        /// added here are visible to saveCategories.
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
        protected string PostURL;
        protected string PostEncoding;
        protected LinkButton LinkButton1;
        protected string UserID;
        protected bool NLEntry;
        protected string CatTopicID;

        protected string LangFormName;

        protected void Page_Load(object sender, EventArgs e) {

            Contact = new Contact.Contact();
            CULanguage = new ContentUpdate.Language();
            CULabelling = new ContentUpdate.Field();

            // A missing "fi" makes the form ID "1". The value is later converted with
            // Convert.ToInt32 and used to build mail labelling names.
            FormID = Utility.GetQueryString("fi", "1");
            CatTopicID = this.Utility.GetFormRequest("CatTopicID", "");
            LangFormName = this.Utility.GetFormRequest("LangFormName", "");
            // This must run before the next line and before any category save, since it wraps
            // CatTopicID in commas and fills languageCheckedList.
            this.GetCheckedValue();

            PublicCategories.LanguageCheckedList = this.languageCheckedList;

            UserEmail = Utility.GetFormRequest("Email", "");

            NLEntry = false;

            // Request.Form returns null only when the key is absent, so any posted "newsletter"
            // value, even an empty one, sets NLEntry.
            if (Request.Form["newsletter"] != null) {
                NLEntry = true;
            }
            // The language comes from the posted LanguageID rather than from a stored contact,
            // because for a new address no contact exists yet.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetFormRequest("LanguageID", "")));
            CULabelling.LoadByName("user_reg_redirect");


            RedirectURL = Utility.GetFormRequest("redirect", CULabelling.Fields["URL"].Value);
            Uri redirectTarget;
            // TryCreate resolves RedirectURL against the current request URL, so a relative path
            // such as /done.aspx lands on the same host and is kept. An absolute URL on another
            // host, or a string that cannot form a URI, is replaced by the labelling URL.
            if (!Uri.TryCreate(Request.Url, RedirectURL, out redirectTarget) || !string.Equals(redirectTarget.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase))
                RedirectURL = CULabelling.Fields["URL"].Value;
            PostURL = Utility.GetFormRequest("posturl", "");
            PostEncoding = Utility.GetFormRequest("postencoding", "");

            if (!Page.IsPostBack) {



                // A result of "0" is treated as "no contact with this email". Only then, and only
                // with NLEntry set, is a new contact built.
                if (Address.GetContactID(UserEmail) == "0") {
                    if (NLEntry) {
                        // With compare fields configured for this form, every posted key is routed
                        // through compareFields. Source is first set to empty, so it keeps that
                        // value unless a mapping writes it.
                        if (Address.getCompareFormFields(FormID) != false) {
                            fillContactFields("Source", "");
                            for (int i = 0; i < Request.Form.Count; i++) {
                                compareFields(Request.Form.AllKeys[i], Request.Form[i], FormID);
                            }
                        } else {
                            // Vergleich nicht an, weil keine Felder eingerichtet sind
                            List<string> formFields = new List<string>();
                            // Without compare fields, posted keys are matched by name against the
                            // form's visible fields after the "WebGenerate1:" prefix is stripped.
                            // Each matching value is set on the Contact property of that name.
                            foreach (DataRow formField in new Formfield().VisibleFields(Convert.ToInt32(FormID)).Tables[0].Rows)
                                formFields.Add(formField["formfield"].ToString());
                            for (int i = 0; i < Request.Form.Count; i++) {
                                if (formFields.Contains(Request.Form.AllKeys[i].Replace("WebGenerate1:", "")))
                                    fillContactFields(Request.Form.AllKeys[i].Replace("WebGenerate1:", ""), Request.Form[i]);
                            }
                        }

                        // These run after the posted values, so they overwrite anything the form
                        // mapped into the same four properties.
                        fillContactFields("ContactStatus", "3");
                        fillContactFields("ContactTypeID", "1");
                        fillContactFields("Code", Address.getCode());
                        fillContactFields("TestRecipient", "0");
                        Contact.Save();
                        // After Save, the contact is looked up again by email and reloaded, so
                        // ContactID holds the stored value before categories are saved against it.
                        UserID = Address.GetContactID(UserEmail);
                        Contact.Load(UserID);
                        if (this.Contact.ContactID != "") {
                            this.PublicCategories.saveCategories(this.CatTopicID, this.Contact.ContactID);
                        }
                        // The opt-in mail "user_reg_mail_1" goes to the contact only when the
                        // form's opt-in mode is "1" and CheckUserCategoriesOptIn returns false.
                        if (Address.GetOptInMode(Convert.ToInt32(FormID)) == "1") {
                            if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID) == false) {
                                BuildEmail("user_reg_mail_1", false);
                            }
                        }
                        // This mail is always built for a new entry. With FormID "2", for example,
                        // it loads "user_reg_mail2". Because AdditionalText is true, it goes to
                        // AdditionalToEmail rather than the contact.
                        BuildEmail("user_reg_mail" + FormID, true);
                    }
                } else {
                    // For an address that already exists, categories and mails are handled only
                    // when CheckUserCategoriesOptIn returns true for the posted categories.
                    if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID)) {
                        if (Address.GetContactID(UserEmail) != "0") {
                            this.Contact.Load(Address.GetContactID(UserEmail));
                            this.PublicCategories.saveCategories(this.CatTopicID, this.Contact.ContactID);
                            if (Address.GetOptInMode(Convert.ToInt32(FormID)) == "1") {
                                if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID) == false) {
                                    BuildEmail("user_reg_mail_1", false);
                                }
                            }
                            BuildEmail("user_reg_mail" + FormID, true);
                        }
                    }
                }
                // Course enrollment runs for any contact whose ContactID is non-empty at this
                // point. A missing "courseid" gives 0, which skips it.
                if (Contact.ContactID != "") {
                    int courseID = Convert.ToInt32(Utility.GetFormRequest("courseid", "0"));
                    if (courseID != 0) {
                        SaveCourse(courseID, Convert.ToInt32(Contact.ContactID));
                    }
                }
            }

            // This sits outside the IsPostBack block, so forwarding happens on every request that
            // has a posturl.
            if (PostURL != "") {
                string postData = "";
                for (int i = 0; i < Request.Form.Count; i++) {
                    // Every field except one named "submit" (compared case-insensitively) is
                    // appended as key=value&. For example, Email=x and newsletter=1 give
                    // "Email=x&newsletter=1&", keeping the trailing ampersand.
                    if (Request.Form.AllKeys[i].ToString().ToLower() != "submit") {
                        postData += Request.Form.AllKeys[i] + "=" + Request.Form[i] + "&";
                    }
                }
                WebRequest webRequest = WebRequest.Create(PostURL) as HttpWebRequest;
                webRequest.Method = "POST";
                webRequest.ContentType = "application/x-www-form-urlencoded";
                System.Text.Encoding postsEncoding;
                // An empty postencoding means UTF-8. Any other value is looked up by name with
                // Encoding.GetEncoding, which throws ArgumentException for a name it does not
                // know.
                if (PostEncoding == "") {
                    postsEncoding = System.Text.Encoding.UTF8;
                } else {
                    postsEncoding = System.Text.Encoding.GetEncoding(PostEncoding);
                }
                StreamWriter streamWriter = new StreamWriter(webRequest.GetRequestStream(), postsEncoding);
                streamWriter.Write(postData);
                streamWriter.Close();
                // GetResponse waits for the remote server. The response is closed unread, though a
                // non-success status makes it throw WebException before the redirect.
                webRequest.GetResponse().Close();
            }

            if (RedirectURL != "") {
                // Response.Redirect(string) ends the response, so nothing after this line runs for
                // the request.
                Response.Redirect(RedirectURL);
            }

        }





        //PublicForms.UI::compareFields(System.String,System.String,System.String)
        private void compareFields(String FieldName, String FieldValue, String FormularID) {
            // Finds the single mapping row whose formularCompany equals the posted field name. The
            // row's formularNewsletterPro names the Contact property. If fk_field_id is "0", the
            // value is copied as is. Otherwise it is translated through NL_FORMULARFILEDSVALUE
            // from value_extern to value_intern, and it is skipped when no translation row exists.
            String NLField = "";
            String NLfieldID = "";

            List<SqlParameter> oParameterList = new List<SqlParameter>();
            oParameterList.Add(new SqlParameter("@FormularID", FormularID));
            oParameterList.Add(new SqlParameter("@FieldName", FieldName));
            DSFormularField = DB.ExecuteDataset("SELECT * FROM NL_FORMULARFIELDS WHERE (fk_formularID = @FormularID ) AND (formularCompany = @FieldName)", oParameterList.ToArray());

            // Zero or several matching rows leave the field unmapped. The loop therefore reads
            // exactly one row.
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

                    if (DSFieldValue.Tables[0].Rows.Count > 0) {
                        fillContactFields(NLField, DSFieldValue.Tables[0].Rows[0]["value_intern"].ToString());
                    }
                }
            }
        }
        //PublicForms.UI::fillContactFields(System.String,System.String)
        private void fillContactFields(String DBField, String FieldValue) {
            // Sets the Contact property named DBField to the string through reflection. Any
            // exception, for example for a name Contact lacks, is swallowed, so that field is
            // simply left unchanged.
            try {
                Contact.GetType().InvokeMember(DBField, BindingFlags.SetProperty, null, Contact, new object[] { FieldValue });
            } catch {
            }
        }

        private void SaveCourse(int courseID, int contactID) {
            // Links the contact to the course. The course's interval and hour are copied into the
            // contact-level values, and LastSend is set to the current time before
            // saveCourseContact stores them.
            Renmenex.Contact.Course Course = new Renmenex.Contact.Course();
            Course.CourseID = courseID;
            string hasContacts = "0";
            if (hasContacts == "0") {
                Course.ContactID = contactID;
                Course.IntervalContact = Course.IntervalCourse;
                Course.HourContact = Course.HourCourse;
                Course.LastSend = DateTime.Now;
                Course.saveCourseContact();
            }
        }

        //PublicForms.UI::BuildEmail(System.String,System.Boolean)
        private void BuildEmail(String LoadLabellingName, Boolean AdditionalText) {
            // This reloads CULabelling with the mail's labelling set. RedirectURL was already read
            // from the earlier "user_reg_redirect" set, so that value is unaffected.
            CULabelling.LoadByName(LoadLabellingName);
            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
            SendMessage.Recipient = Contact.Email;
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;
            String Text = CULabelling.Fields["Text"].Plaintext;
            // For the additional mail, the recipient switches from the contact to
            // AdditionalToEmail, and AdditionalText is placed before the main text.
            if (AdditionalText == true) {
                SendMessage.Recipient = CULabelling.Fields["AdditionalToEmail"].Plaintext;
                Text = CULabelling.Fields["AdditionalText"].Plaintext + Text;
            }
            // This cuts the URL at ".aspx" and also drops the two characters before it. For
            // example, ".../forms/xy.aspx?fi=1" becomes ".../forms/", which is then passed as a
            // base URL to ReplaceContact.
            String CurrURL = Request.Url.ToString();
            int Pos = CurrURL.IndexOf(".aspx");
            CurrURL = CurrURL.Substring(0, Pos - 2);
            SendMessage.Body = Address.ReplaceContact(Contact, Text, CurrURL, "");
            SendMessage.Send();
        }

        private void GetCheckedValue() {
            // LangFormName lists bracketed input names, such as "[12_a][15_b]". Splitting on ']'
            // and removing '[' yields "12_a" and "15_b". Each of these is read as a form field,
            // and the part before '_' is the category ID.
            String[] LangForms = this.LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // Wrapping CatTopicID in commas lets ",12," match whole IDs only. For example, "12,15"
            // becomes ",12,15,", and an empty value becomes ",".
            if (!this.CatTopicID.EndsWith(",")) this.CatTopicID += ",";
            if (!this.CatTopicID.StartsWith(",")) this.CatTopicID = "," + this.CatTopicID;
            foreach (String k in LangForms) {
                String langInput = k.Replace("[", "");
                string v = this.Utility.GetFormRequest(langInput, "");

                String[] caLa = langInput.Split('_');
                // A non-empty input adds its category ID if missing and stores the value, removing
                // any earlier entry to avoid a duplicate-key exception. An empty input removes the
                // ID unless an earlier input already checked it. Trace: with "[12_a][12_b]" and
                // only 12_b posted, 12_a removes 12 and 12_b adds it back.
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
