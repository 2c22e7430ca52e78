/*
 * Receives a posted newsletter registration, creates or updates the contact, sends the configured
 * mails, and can then forward the post and redirect. Page_Load runs GetCheckedValue first, because
 * PublicCategories and saveCategories depend on CatTopicID and the checked-language map. For an
 * unknown email with a 'newsletter' field, the contact is filled through compareFields mappings or
 * from the form's visible fields, then saved, reloaded and mailed. For a known email, categories
 * are saved and mails sent only when CheckUserCategoriesOptIn returns true. fillContactFields sets
 * Contact properties by name, and BuildEmail composes each message.
 */
#region references

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.MessageHandler;
using SendMessage = Renmenex.MessageHandler.SendMessage;
using Renmenex.SessionState;
using Renmenex.Utility;

#endregion

namespace Renmenex.PublicForms.UI
{
    public class nlregexternal : System.Web.UI.Page
    {
        #region declarations

        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.Contact.Contact Contact;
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
        protected UserControl OptInOut1;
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
        
        private Address Address = new Address();
        private SendMessage SendMessage = new SendMessage();
        private PublicCategories PublicCategories = new PublicCategories();

        private Utility Utility = new Utility();
        /// <summary>
        /// Maps a topic id to the posted value of its checked language field. GetCheckedValue fills
        /// it, and it is handed to PublicCategories before categories are saved.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();
        
        #endregion

        protected void Page_Load(object sender, EventArgs e)
        {
            // Init Class Variables
            Contact = new Renmenex.Contact.Contact();

            CULanguage = new Language();
            CULabelling = new Field();

            // Init format variables
            FormID = Utility.GetQueryString("fi", "1");
            this.CatTopicID = this.Utility.GetFormRequest("CatTopicID", "");
            this.LangFormName = this.Utility.GetFormRequest("LangFormName", "");

            this.GetCheckedValue();
            this.PublicCategories.LanguageCheckedList = this.languageCheckedList;
            
            UserEmail = this.Utility.GetFormRequest("Email", "");
			NLEntry = false;
            // Registration Form for NL
            if (Request.Form["newsletter"] != null)
            {
				// Any posted 'newsletter' key, whatever its value, sets this; without it an
				// unknown email creates no contact.
				NLEntry = true;
            }
            PublicForms.UI.Utility.WriteEventLog("begin");
            //Language & Labelling Container (Error Message)
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(this.Utility.GetFormRequest("LanguageID", "")));
            CULabelling.LoadByName("nl_registration_D_" + FormID);

            // Get form values
            RedirectURL = this.Utility.GetFormRequest("redirect", CULabelling.Fields["RedirectURL"].Value);
            Uri redirectTarget;
            // A posted redirect is resolved against the current request URL. If it cannot be
            // parsed or lands on a different host, the container's RedirectURL is used instead.
            // Example: 'thanks.aspx' resolves to the same host and is kept.
            if (!Uri.TryCreate(Request.Url, RedirectURL, out redirectTarget) || !string.Equals(redirectTarget.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase))
                RedirectURL = CULabelling.Fields["RedirectURL"].Value;
            PostURL = this.Utility.GetFormRequest("posturl", CULabelling.Fields["PostURL"].Value);
            PostEncoding = this.Utility.GetFormRequest("postencoding", "");
            // A result of '0' means no contact exists yet for the posted email, which leads into
            // the creation path.
            if (Address.GetContactID(UserEmail) == "0")
            {
                if (NLEntry)
                {
                    // With compare mappings, 'Source' is cleared first and every posted field goes
                    // through compareFields. Without them, a posted field is copied straight onto
                    // the contact only if its name, after removing the 'WebGenerate1:' prefix,
                    // matches a visible field of the form.
                    if (Address.getCompareFormFields(FormID))
                    {
                        fillContactFields("Source", "");
                        for (int i = 0; i < Request.Form.Count; i++)
                        {
                            compareFields(Request.Form.AllKeys[i], Request.Form[i], FormID);
                        }
                    }
                    else
                    {
                        List<string> formFields = new List<string>();
                        foreach (DataRow formField in new Formfield().VisibleFields(Convert.ToInt32(FormID)).Tables[0].Rows)
                            formFields.Add(formField["formfield"].ToString());
                        for (int i = 0; i < Request.Form.Count; i++)
                        {
                            if (formFields.Contains(Request.Form.AllKeys[i].Replace("WebGenerate1:", "")))
                                fillContactFields(Request.Form.AllKeys[i].Replace("WebGenerate1:", ""), Request.Form[i]);
                        }
                    }

                    // These fixed values are set after the posted fields, so they override any
                    // posted field with the same name.
                    fillContactFields("ContactStatus", "3");
                    fillContactFields("ContactTypeID", "1");
                    fillContactFields("Code", Address.getCode());
                    fillContactFields("TestRecipient", "0");

                    this.Contact.Save();
                    // After Save, the new id is read back by email and the contact is reloaded, so
                    // later steps work on the stored record.
                    UserID = Address.GetContactID(UserEmail);
                    Contact.Load(UserID);
                    if (this.Contact.ContactID != "")
                    {
                        this.PublicCategories.saveCategories(this.CatTopicID, this.Contact.ContactID);
                    }
                    // The contact mail goes out only in opt-in mode '1' and when
                    // CheckUserCategoriesOptIn returns false. The AdditionalText mail to the
                    // container's AdditionalToEmail is sent in every case on this path.
                    if (Address.GetOptInMode(Convert.ToInt32(FormID)) == "1")
                    {
                        //OptInMode
                        if (!this.Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID))
                        {
                           
                            BuildEmail("nl_registration_E_" + FormID, false);
                        }
                    }
                    BuildEmail("nl_registration_E_" + FormID, true);
                }
            }
            else
            {
                // The check is run again after saveCategories, and that second result decides
                // whether the contact mail is sent.
                if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID))
                {
                    if (Address.GetContactID(UserEmail) != "0")
                    {
                        Contact.Load(Address.GetContactID(UserEmail));
                        this.PublicCategories.saveCategories(this.CatTopicID, this.Contact.ContactID);
                        // OptInMode
                        if (Address.GetOptInMode(Convert.ToInt32(FormID)) == "1")
                        {

                            if (!this.Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID))
                            {
                                BuildEmail("nl_registration_E_" + FormID, false);
                            }
                        }
                        BuildEmail("nl_registration_E_" + FormID, true);
                    }
                }
            }

            if (Contact.ContactID != "")
            {
                // A posted non-zero courseid enrols the loaded contact; Convert.ToInt32 throws on
                // a non-numeric value.
                int int_courseid = Convert.ToInt32(Utility.GetFormRequest("courseid", "0"));
                if (int_courseid != 0) SaveCourse(int_courseid, Convert.ToInt32(Contact.ContactID));
            }

            // Post Variables
            if (PostURL != "")
            {
                string strPost = "";
                for (int i = 0; i < Request.Form.Count; i++)
                {
                    if (Request.Form.AllKeys[i].ToString().ToLower() != "submit")
                    {
                        strPost = strPost + Request.Form.AllKeys[i] + "=" + Request.Form[i] + "&";
                    }
                }
                strPost = strPost.Replace("&apos;", "'");
                HttpWebRequest req = WebRequest.Create(PostURL) as HttpWebRequest;
                req.Method = "POST";
                req.ContentType = "application/x-www-form-urlencoded";
                CookieContainer cookieContainer = new CookieContainer();
                req.CookieContainer = cookieContainer;
                Encoding msgEncoding;
                // An empty postencoding means UTF-8; any other value is looked up by name with
                // Encoding.GetEncoding, which throws on an unknown name.
                if (PostEncoding == "")
                {
                    msgEncoding = Encoding.UTF8;
                }
                else
                {
                    msgEncoding = Encoding.GetEncoding(PostEncoding);
                }
                StreamWriter sw = new StreamWriter(req.GetRequestStream(), msgEncoding);
                sw.Write(strPost);
                sw.Close();
                // The response is closed without being read; an error status from the target
                // surfaces as a WebException from GetResponse.
                HttpWebResponse response = req.GetResponse() as HttpWebResponse;
                response.Close();
            }
            // Redirect to Confirmation Page of Template
            if (RedirectURL != "")
            {
                Response.Redirect(RedirectURL);
            }
        }

        /// <summary>
        /// Maps one posted field onto the contact through NL_FORMULARFIELDS, and goes on only when
        /// exactly one row matches the form id and the posted name. With fk_field_id '0', the raw
        /// value goes into the contact property named by formularNewsletterPro. Otherwise the value
        /// is translated through NL_FORMULARFILEDSVALUE from value_extern to value_intern, and a
        /// value with no matching row leaves the property untouched.
        /// </summary>
        private void compareFields(string FieldName, string FieldValue, string FormularID)
        {
            string ContactFieldName = "";
            string dbFieldID = "";

            List<SqlParameter> FormularField = new List<SqlParameter>();

            FormularField.Add(new SqlParameter("@FormularID", FormularID));
            FormularField.Add(new SqlParameter("@FieldName", FieldName));

            this.DSFormularField = DB.ExecuteDataset("SELECT * FROM NL_FORMULARFIELDS WHERE (fk_formularID = @FormularID ) AND (formularCompany = @FieldName)", FormularField.ToArray());
            if (DSFormularField.Tables[0].Rows.Count == 1)
            {
                for (int i = 0; i < DSFormularField.Tables[0].Rows.Count; i++)
                {
                    ContactFieldName = DSFormularField.Tables[0].Rows[i]["formularNewsletterPro"].ToString();
                    dbFieldID = DSFormularField.Tables[0].Rows[i]["fk_field_id"].ToString();
                }

                if (dbFieldID == "0")
                {
                    fillContactFields(ContactFieldName, FieldValue);
                }
                else
                {
                    List<SqlParameter> FieldValues = new List<SqlParameter>();
                    FieldValues.Add(new SqlParameter("@fieldID", dbFieldID));
                    FieldValues.Add(new SqlParameter("@FieldValue", FieldValue));

                    this.DSFieldValue = DB.ExecuteDataset("SELECT value_intern FROM NL_FORMULARFILEDSVALUE WHERE (field_id = @fieldID ) AND (value_extern = @FieldValue )", FieldValues.ToArray());
                    if (this.DSFieldValue.Tables[0].Rows.Count > 0)
                    {
                        fillContactFields(ContactFieldName, this.DSFieldValue.Tables[0].Rows[0]["value_intern"].ToString());
                    }
                }
            }
        }

        /// <summary>
        /// Sets the Contact property named DBField to the string value by reflection. Any failure,
        /// such as a name with no matching property, is swallowed, so posted fields that map to
        /// nothing are skipped.
        /// </summary>
        private void fillContactFields(string DBField, string FieldValue)
        {
            try
            {
                Contact.GetType().InvokeMember(DBField, BindingFlags.SetProperty, null, Contact, new object[] { FieldValue });
            }
            catch
            {
                // Hidden Input Exit this element in Contact Table not Defined
            }
        }

        /// <summary>
        /// Links the contact to the course. It copies the course's interval and hour into the
        /// contact-specific fields and stamps LastSend with the local time before
        /// saveCourseContact.
        /// </summary>
        private void SaveCourse(int courseID, int contactID)
        {
            Course course = new Course();
            course.CourseID = courseID;

            string _double = "0";
            if (_double == "0")
            {
                course.ContactID = contactID;
                course.IntervalContact = course.IntervalCourse;
                course.HourContact = course.HourCourse;
                course.LastSend = System.DateTime.Now;
                course.saveCourseContact();
            }
        }

        /// <summary>
        /// Loads the named container into the shared CULabelling and sends one message built from
        /// its Sender, Alias, Subject and Text fields. With AdditionalText, the recipient becomes
        /// AdditionalToEmail instead of the contact, and AdditionalText is put in front of the
        /// body. After the first call, container D is no longer loaded.
        /// </summary>
        private void BuildEmail(string LoadLabellingName, bool AdditionalText)
        {
            // Labelling for internal Email
            this.CULabelling.LoadByName(LoadLabellingName);
            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
            SendMessage.Recipient = Contact.Email;
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;
            string AllTextBlocks = CULabelling.Fields["Text"].Plaintext;
            if (AdditionalText)
            {
                // Send Email to External Email Address
                SendMessage.Recipient = CULabelling.Fields["AdditionalToEmail"].Plaintext;
                AllTextBlocks = CULabelling.Fields["AdditionalText"].Plaintext + AllTextBlocks;
            }

            string CustomerBaseURL = Request.Url.ToString();
            int last = CustomerBaseURL.IndexOf(".aspx");
            // Example: a request ending in '/forms/nlregexternal.aspx?fi=3' keeps the URL up to
            // and including '/forms/'.
            CustomerBaseURL = CustomerBaseURL.Substring(0, CustomerBaseURL.LastIndexOf("/") + 1);

            SendMessage.Body = this.Address.ReplaceContact(this.Contact, AllTextBlocks, CustomerBaseURL, FormID);
            SendMessage.Send();
            
        }

        /// <summary>
        /// Reconciles CatTopicID with the language fields listed in LangFormName as bracketed names
        /// such as '[12_de][15_en]', where the part before '_' is the topic id. A field with a
        /// value adds its topic to CatTopicID and records the value in languageCheckedList. An
        /// empty field removes its topic unless another field has already recorded that topic.
        /// </summary>
        private void GetCheckedValue()
        {
            //To have backward compatible function, because in .NET you can not send an empty checkbox
            string[] TopicProperties = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            // Wrapping CatTopicID in commas lets the ',id,' searches below also match the first
            // and last ids. Example: '12' becomes ',12,' and empty becomes ','.
            if (!CatTopicID.EndsWith(","))
                CatTopicID += ",";

            if (!CatTopicID.StartsWith(","))
                CatTopicID = "," + CatTopicID;

            foreach (string FieldName in TopicProperties)
            {
                string FieldNameTmp = FieldName.Replace("[", "");
                string FieldValue = this.Utility.GetFormRequest(FieldNameTmp, "");
                string[] TopicData = FieldNameTmp.Split("_".ToCharArray());

                if (FieldValue != string.Empty)
                {
                    if (CatTopicID.IndexOf("," + TopicData[0] + ",") < 0)
                        CatTopicID = CatTopicID + TopicData[0] + ",";

                    // A later non-empty value for the same topic replaces the earlier one.
                    if (this.languageCheckedList.ContainsKey(TopicData[0]))
                        this.languageCheckedList.Remove(TopicData[0]);

                    this.languageCheckedList.Add(TopicData[0], FieldValue);
                }
                else
                {
                    // Example: with ',12,' and '12_de' empty, CatTopicID becomes ','. If '12_en'
                    // came earlier in the list with a value, 12 stays.
                    if (CatTopicID.IndexOf("," + TopicData[0] + ",") >= 0 && !this.languageCheckedList.ContainsKey(TopicData[0]))
                        CatTopicID = CatTopicID.Replace("," + TopicData[0] + ",", ",");
                }
            }

        }
    }
}
