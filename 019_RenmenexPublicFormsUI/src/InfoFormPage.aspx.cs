/*
 * Handles a public form post by storing a new contact or re-subscribing an existing one, then
 * sending mails and redirecting. Page_Load drives every step. GetCheckedValue first normalises
 * CatTopicID and fills languageCheckedList, which PublicCategories holds when saveCategories runs.
 * A new contact's properties are set by name through fillContactFields, either through the mapping
 * tables read in compareFields or by matching the form's visible fields. The contact is then
 * reloaded by email, an optional survey ticket is stored, BuildEmail sends two form-specific info
 * mails, and the browser is redirected when a target is set.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Reflection;
using System.Data;
using System.Data.SqlClient;
using System.Collections.Generic;

using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.MessageHandler;
using Renmenex.Utility;

namespace Renmenex.PublicForms.UI
{
	public class InfoFormPage : System.Web.UI.Page
    {
        /// <summary>
        /// Helpers are created with each page object, so every request gets its own; SendMessage is
        /// reused by each BuildEmail call, which reassigns all the properties it sets.
        /// </summary>
        Address Address = new Address();
        Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();
        PublicCategories PublicCategories = new PublicCategories();
        Utility Utility = new Utility();

		protected Language CULanguage;
		protected Field CULabelling;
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

        protected String Language;
        protected String FormID;
        protected String RedirectURL;
        protected String RedirectContent;
        protected String UserEmail;
        protected String UserID;
        protected String CatTopicID;
        protected String ParentRelation;

        protected string strResponse;
        public string actionPage;
        protected string LangFormName;

        /// <summary>
        /// Maps the part of a LangFormName entry before the underscore to the value posted for that
        /// entry; GetCheckedValue fills it and PublicCategories receives the same dictionary.
        /// </summary>
        private Dictionary<string, string> languageCheckedList = new Dictionary<string, string>();

        protected void Page_Load(object sender, System.EventArgs e)
        {
            Contact = new Contact.Contact();
            CULanguage = new Language();
            CULabelling = new Field();

            // The form id comes from query key fi, with "1" passed as the fallback; it is later
            // converted with Convert.ToInt32, so it must be numeric.
            this.FormID = Utility.GetQueryString("fi", "1");
            this.CatTopicID = Utility.GetFormRequest("CatTopicID");
            LangFormName = Utility.GetFormRequest("LangFormName");

            // Must run after CatTopicID and LangFormName are read, because it parses LangFormName
            // and rewrites CatTopicID in place.
            GetCheckedValue();
            PublicCategories.LanguageCheckedList = this.languageCheckedList;

            this.UserEmail = Utility.GetFormRequest("Email");

            ParentRelation = Utility.GetFormRequest("ParentRelation");

            // LanguageCode is set before the first LoadByName call, and every later labelling load
            // in this request runs after it.
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetFormRequest("LanguageID")));
            CULabelling.LoadByName("user_reg_redirect");


            // A posted redirect that differs from the configured URL is kept only if it resolves
            // to this request's host; the configured URL itself is accepted without the host
            // check.
            this.RedirectURL = Utility.GetFormRequest("redirect", CULabelling.Fields["URL"].Value);
            if (this.RedirectURL != CULabelling.Fields["URL"].Value && !IsLocalUrl(this.RedirectURL))
            {
                this.RedirectURL = CULabelling.Fields["URL"].Value;
            }

            // This result picks the create branch or the re-subscribe branch below and is also
            // passed on to SaveSurveyTicket.
            bool isNewUser = Address.CheckISNewUser(this.UserEmail);


            // Creating or updating the contact happens only on the first request; the
            // hidden-field, survey, mail and redirect steps below run on postbacks too.
            if (!Page.IsPostBack)
            {
                if (isNewUser)
                {
                    if (Address.getCompareFormFields(this.FormID))
                    {
                        // Source is cleared before the mapped fields are applied, so a mapping
                        // that targets Source can still set it afterwards.
                        fillContactFields("Source", "");
                        for (int i = 0; i < Request.Form.Count; i++)
                        {
                            // Every posted key goes through the mapping, including keys with no
                            // mapping row; those only add a line to strResponse.
                            compareFields(Request.Form.AllKeys[i], Request.Form[i], this.FormID);
                        }
                    }
                    else
                    {
                        // Without a mapping, only posted keys that name a visible field of this
                        // form are copied, after stripping the WebGenerate1: prefix, so
                        // WebGenerate1:Email is matched as Email.
                        List<string> formFields = new List<string>();
                        foreach (DataRow formField in new Formfield().VisibleFields(Convert.ToInt32(this.FormID)).Tables[0].Rows)
                            formFields.Add(formField["formfield"].ToString());
                        for (int i = 0; i < Request.Form.Count; i++)
                        {
                            if (formFields.Contains(Request.Form.AllKeys[i].Replace("WebGenerate1:", "")))
                                fillContactFields(Request.Form.AllKeys[i].Replace("WebGenerate1:", ""), Request.Form[i]);
                        }
                    }
                    // These fixed values are set after the posted ones, so they override any
                    // posted field with the same name.
                    fillContactFields("ContactStatus", "3");
                    fillContactFields("ContactTypeID", "1");
                    fillContactFields("Code", Address.getCode());
                    fillContactFields("TestRecipient", "0");
                    // The contact is re-read by email after saving, so ContactID and the other
                    // properties reflect the stored record.
                    Contact.Save();
                    this.UserID = Address.GetContactID(this.UserEmail);
                    Contact.Load(this.UserID);

                    // Categories and the parent relation need a contact id, and each is written
                    // only when its posted value is neither empty nor "0".
                    if (Contact.ContactID != null && Contact.ContactID != "")
                    {
                        //save categories in NL_SUBTOPIC_CONTACT
                        if (this.CatTopicID != "0" && this.CatTopicID != "")
                        {
                            this.PublicCategories.saveCategories(this.CatTopicID, Contact.ContactID);
                        }
                        //save parent relation in CP_CONTACT_RELATION
                        if (this.ParentRelation != "0" && this.ParentRelation != "")
                        {
                            this.Address.saveParentRelation(this.ParentRelation, Contact.ContactID);
                        }

                    }

                    // In opt-in mode "1" a confirmation mail goes out only while the contact has
                    // not yet opted in for these categories.
                    if (Address.GetOptInMode(Convert.ToInt32(this.FormID)) == "1")
                    {
                        //Not opted in yet build the Email
                        if (!Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID))
                        {
                            BuildEmail("user_reg_mail", false);
                        }
                    }
                    // Writes the field trace built by compareFields; it stays empty when the
                    // visible-field path was used.
                    Response.Write(strResponse);
                }
                else
                {
                    // An existing address is handled only when CheckUserCategoriesOptIn is true
                    // for it; otherwise nothing is saved on this branch.
                    if (Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID))
                    {
                        // A contact id of "0" is treated as no stored contact, so nothing is
                        // loaded or saved then.
                        if (Address.GetContactID(this.UserEmail) != "0")
                        {
                            //opted out and want to opt in again
                            Contact.Load(Address.GetContactID(this.UserEmail));

                            //save categories in NL_SUBTOPIC_CONTACT
                            this.PublicCategories.saveCategories(this.CatTopicID, Contact.ContactID);

                            if (Address.GetOptInMode(Convert.ToInt32(this.FormID)) == "1")
                            {
                                //Not opted in yet build the Email
                                if (!Address.CheckUserCategoriesOptIn(UserEmail, this.CatTopicID))
                                {
                                    BuildEmail("user_reg_mail", false);
                                }
                            }
                        }
                    }
                }
            }
            for (int i = 0; i < Request.Form.Count; i++)
            {
                if (Request.Form.AllKeys[i].ToString().ToLower() != "submit")
                {
                    // Every posted field except submit (case-insensitive) becomes a hidden input,
                    // with name and value HTML-encoded, collected in RedirectContent.
                    RedirectContent = RedirectContent + "<input type=\"hidden\" name=\"" + HttpUtility.HtmlEncode(Request.Form.AllKeys[i]) + "\" value=\"" + HttpUtility.HtmlEncode(Request.Form[i]) + "\">";
                }
            }
            // Reloaded on every request, so an existing contact is loaded before the survey ticket
            // and the mails use it.
            this.Contact.Load(this.Address.GetContactID(this.UserEmail));

            // A survey ticket is stored only when SRID is posted and not empty; SRID and the
            // contact id must convert to integers.
            if (Request.Form["SRID"] != null && Request.Form["SRID"] != "")
            {
                this.SaveSurveyTicket(Convert.ToInt32(this.Contact.ContactID), isNewUser, Convert.ToInt32(Request.Form["SRID"]), Request.Form["SRTicket"]);
            }

            // The same form-specific labelling is sent twice: first to the contact, then with
            // AdditionalToEmail as recipient and AdditionalText placed before the text.
            BuildEmail("user_info_mail_" + this.FormID, false);
            BuildEmail("user_info_mail_" + this.FormID, true);


            // An empty RedirectURL leaves the page to render instead of redirecting.
            if (this.RedirectURL != "")
            {
                Response.Redirect(this.RedirectURL);
            }

        }

        /// <summary>
        /// Maps one posted field onto a contact property through NL_FORMULARFIELDS, where
        /// formularCompany is the posted name and formularNewsletterPro the property name;
        /// fk_field_id "0" copies the value directly, any other id translates it through
        /// NL_FORMULARFILEDSVALUE.
        /// </summary>
        void compareFields(string FieldName, string FieldValue, string FormularID)
        {
            string FieldFilter = "";
            string fk_field_id = "";

            List<SqlParameter> DBparam = new List<SqlParameter>();
            DBparam.Add(new SqlParameter("@FormularID", FormularID));
            DBparam.Add(new SqlParameter("@FieldName", FieldName));

            DSFormularField = DB.ExecuteDataset("SELECT * FROM NL_FORMULARFIELDS WHERE (fk_formularID = @FormularID ) AND (formularCompany = @FieldName)", DBparam.ToArray());

            // Only an unambiguous mapping is used; zero or several matching rows leave the contact
            // unchanged and the trace shows empty filter and id.
            if (DSFormularField.Tables[0].Rows.Count == 1)
            {
                for (int k = 0; k < DSFormularField.Tables[0].Rows.Count; k++)
                {
                    FieldFilter = DSFormularField.Tables[0].Rows[k]["formularNewsletterPro"].ToString();
                    fk_field_id = DSFormularField.Tables[0].Rows[k]["fk_field_id"].ToString();
                }

                if (fk_field_id == "0")
                {
                    fillContactFields(FieldFilter, FieldValue);
                }
                else
                {
                    List<SqlParameter> DBparam2 = new List<SqlParameter>();
                    DBparam2.Add(new SqlParameter("@fieldID", fk_field_id));
                    DBparam2.Add(new SqlParameter("@FieldValue", FieldValue));

                    // The posted value is looked up as value_extern and replaced by the first
                    // value_intern; with no matching row the property is not set.
                    DSFieldValue = DB.ExecuteDataset("SELECT value_intern FROM NL_FORMULARFILEDSVALUE WHERE (field_id = @fieldID ) AND (value_extern = @FieldValue )", DBparam2.ToArray());
                    if (DSFieldValue.Tables[0].Rows.Count > 0)
                    {
                        fillContactFields(FieldFilter, DSFieldValue.Tables[0].Rows[0]["value_intern"].ToString());
                    }
                }
            }
            // Appends one trace line per posted field, for example Email / Email0 = the value,
            // with all three parts HTML-encoded.
            strResponse = strResponse + HttpUtility.HtmlEncode(FieldName) + " / " + HttpUtility.HtmlEncode(FieldFilter + fk_field_id) + " = " + HttpUtility.HtmlEncode(FieldValue) + "<br>";
        }

        /// <summary>
        /// Resolves url against the current request URL, so a relative path like /thanks.aspx
        /// counts as local, while an absolute URL with another host or an unparsable value returns
        /// false; only the host is compared, case-insensitively.
        /// </summary>
        private bool IsLocalUrl(string url)
        {
            Uri target;
            if (!Uri.TryCreate(Request.Url, url, out target))
            {
                return false;
            }
            return string.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// Sets the Contact property named DBField to the string value by reflection; any exception
        /// is discarded, so an unknown name or a rejected value leaves the contact unchanged.
        /// </summary>
        void fillContactFields(string DBField, string FieldValue)
        {
            try
            {
                Contact.GetType().InvokeMember(DBField, System.Reflection.BindingFlags.SetProperty, null, Contact, new Object[] { FieldValue });
            }
            catch
            {
            }
        }


        /// <summary>
        /// Records a survey entry for the contact unless this exact contact, survey and ticket row
        /// already exists.
        /// </summary>
        private void SaveSurveyTicket(int ContactID, bool newContact, int SurveyID, string Ticket)
        {
            Boolean TicketOk;
            //Überprüfung, ob bereits Ticket vorhanden ist
            List<SqlParameter> DBparam = new List<SqlParameter>();
            DBparam.Add(new SqlParameter("@ContactID", ContactID));
            DBparam.Add(new SqlParameter("@SurveyID", SurveyID));
            DBparam.Add(new SqlParameter("@Ticket", Ticket));

            DSCPTestSave = DB.ExecuteDataset("SELECT * FROM CP_CONTACT_TICKET WHERE fk_contact_id = @ContactID AND fk_survey_id = @SurveyID AND ticket = @Ticket", DBparam.ToArray());
            // With no matching row, SRTyp other than "0" (including a missing SRTyp) allows the
            // insert at once; SRTyp "0" allows it only if the contact has no ticket at all for
            // this survey.
            if (DSCPTestSave.Tables[0].Rows.Count == 0)
            {
                TicketOk = false;
                //bei anderem Umfragetyp Ticket überschreiben, sonst Ticket überprüfen
                if (Request.Form["SRTyp"] != "0")
                {
                    //OverWrite Ticket
                    TicketOk = true;
                }
                else
                {
                    List<SqlParameter> DBparam2 = new List<SqlParameter>();
                    DBparam2.Add(new SqlParameter("@ContactID", ContactID));
                    DBparam2.Add(new SqlParameter("@SurveyID", SurveyID));

                    DSCPTyp = DB.ExecuteDataset("SELECT * FROM CP_CONTACT_TICKET WHERE fk_contact_id = @ContactID AND fk_survey_id = @SurveyID ", DBparam2.ToArray());
                    if (DSCPTyp.Tables[0].Rows.Count == 0)
                    {
                        TicketOk = true;
                        //OverWrite Ticket
                    }
                }

                if (TicketOk)
                {
                    List<SqlParameter> DBparam3 = new List<SqlParameter>();
                    DBparam3.Add(new SqlParameter("@ContactID", ContactID));
                    DBparam3.Add(new SqlParameter("@SurveyID", SurveyID));
                    DBparam3.Add(new SqlParameter("@Ticket", Ticket));
                    // The bool is passed as 1 or 0, and the literal 1 is the third argument to
                    // CP_InsertSurveyEntry.
                    DBparam3.Add(new SqlParameter("@NewContact", Convert.ToInt16(newContact)));
                    DB.ExecuteDataset("EXEC CP_InsertSurveyEntry @ContactID, @SurveyID, 1, @Ticket, @NewContact", DBparam3.ToArray());
                }
            }
        }



        /// <summary>
        /// Loads the named labelling into the shared CULabelling, replacing what was loaded before,
        /// and sends one mail from its Sender, Alias, Subject and Text fields to the current
        /// contact's email.
        /// </summary>
        void BuildEmail(string LoadLabellingName, bool AdditionalText)
        {
            CULabelling.LoadByName(LoadLabellingName);
            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
            SendMessage.Recipient = Contact.Email;
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;
            string Text = CULabelling.Fields["Text"].Plaintext;
            // For the additional copy the recipient comes from the labelling instead of the
            // contact, and AdditionalText is placed before the main text.
            if (AdditionalText)
            {
                SendMessage.Recipient = CULabelling.Fields["AdditionalToEmail"].Plaintext;
                Text = CULabelling.Fields["AdditionalText"].Plaintext + Text;
            }
            string str;
            str = Request.Url.ToString();
            string substr;
            int i;
            i = str.IndexOf(".aspx");
            // The base URL is the request URL cut before .aspx and two more characters, so a URL
            // ending in /forms/ab.aspx?fi=3 yields the part ending in /forms/.
            substr = str.Substring(0, i - 2);

            // ReplaceContact receives the contact, the text and that base URL, and its result
            // becomes the body.
            SendMessage.Body = Address.ReplaceContact(Contact, Text, substr, "");
            SendMessage.Send();
        }


        /// <summary>
        /// Parses LangFormName, for example [160_6] gives the posted key 160_6 and the id 160; a
        /// non-empty posted value adds the id to CatTopicID and records it in languageCheckedList,
        /// an empty one removes the id from CatTopicID unless it was already recorded.
        /// </summary>
        void GetCheckedValue()
        {
            //"[160_6]-[160_7]-[157_6]-[157_7]-[106_13]-[106_20]-[95_12]-[95_11]-[95_10]-[95_9]-"
            string[] sLangFormNameArray = LangFormName.Split("]".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
            // CatTopicID is wrapped in commas so ids can be matched as ,id, without partial hits;
            // "5,7" becomes ",5,7," and an empty value becomes ",".
            if (!CatTopicID.EndsWith(","))
                CatTopicID += ",";
            if (!CatTopicID.StartsWith(","))
                CatTopicID = "," + CatTopicID;
            foreach (string sLangFormName in sLangFormNameArray)
            {
                string sForm = sLangFormName.Replace("[", "");
                string sValue = Utility.GetFormRequest(sForm, "");
                string[] sFormArray = sForm.Split('_');
                if (sValue != string.Empty) 
                {
                    if (CatTopicID.IndexOf("," + sFormArray[0] + ",") < 0)
                        CatTopicID += sFormArray[0] + ",";
                    // A repeated id keeps the value of its last entry with a non-empty posted
                    // value.
                    if (languageCheckedList.ContainsKey(sFormArray[0]))
                        languageCheckedList.Remove(sFormArray[0]);
                    languageCheckedList.Add(sFormArray[0], sValue);
                }
                else
                {
                    // Replacing ",160," with "," keeps the list wrapped, so ",5,160,7," becomes
                    // ",5,7,".
                    if (!(CatTopicID.IndexOf("," + sFormArray[0] + ",") < 0) && !languageCheckedList.ContainsKey(sFormArray[0]))
                        CatTopicID = CatTopicID.Replace("," + sFormArray[0] + ",", ",");
                }
            }
            
            
        }

	}
}
