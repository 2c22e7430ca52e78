/*
 * Lists the contacts still pending for one form and lets the user resend their activation mail. On
 * the first request, Page_Load reads the form id, Labelling fills the headings and column labels
 * from the form's advisor container, and LoadData binds the pending contacts to the repeater. On
 * the send postback, butSend_OnClick reads the pending list again and mails each posted contact
 * still on it through BuildEmail. BuildEmail reuses the page-level CULabelling and SendMessage
 * objects, so it reassigns their properties on every call.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.MessageHandler;

namespace Renmenex.PublicForms.UI
{
    public class NLRegPendingSubscription : System.Web.UI.Page
    {
        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected string Language;
        protected Label Label1;
        protected Button Button1;
        protected Panel Panel1;
        protected Label Label2;
        protected Button Button2;
        protected Panel Panel2;

        String formId;
        String langId;
        /// <summary>
        /// Set only by Labelling, which runs only on the first request; LoadData, its only reader,
        /// runs in the same branch right after it.
        /// </summary>
        String msgNoPendingContact;

        protected HtmlHead head;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleH1;
        protected HtmlGenericControl IntroH2;
        protected Panel ActivPanel;
        protected Label IntroLabel;
        protected HtmlGenericControl pnContacts;
        protected Button butSend;
        protected Literal SalutationLabel;
        protected Literal FirstnameLabel;
        protected Literal SurnameLabel;
        protected Literal EmailLabel;
        protected Literal SubscribeDateLabel;
        protected Literal SendingDateLabel;
        protected Repeater rptContacts;
        protected Button butSendBottom;

        protected void Page_Load(object sender, EventArgs e)
        {
            langId = this.Utility.GetQueryString("ln", "0");
            // If 'fi' gives '0', the id is read from 'fo' instead, which also defaults to '0'.
            formId = this.Utility.GetQueryString("fi", "0");
            if (formId == "0")
                formId = this.Utility.GetQueryString("fo", "0");

            CULanguage = new Language();
            CULabelling = new Field();

            // Labels and the list are built only on the first request; on the send postback the
            // controls keep their state, and butSend_OnClick runs after Page_Load to do the work.
            if (!IsPostBack)
            {
                // Labelling must run first because LoadData shows msgNoPendingContact, which
                // Labelling sets.
                Labelling();
                LoadData();
            }
        }

        private void Labelling()
        {
            Container AdvisorContainer = new Container();
            
            AdvisorContainer.LoadByName("customeradvisor_k_" + formId);

            msgNoPendingContact = AdvisorContainer.Fields["advisor_noPendingContacts"].Value;
            TitleH1.InnerText = this.Page.Title = AdvisorContainer.Fields["advisor_pendingcontacttitle"].Value;
            // The help text has its umlauts replaced, is HTML-decoded and is assigned as
            // InnerHtml, so markup stored in the container is rendered rather than shown as text.
            this.IntroH2.InnerHtml = HttpUtility.HtmlDecode(Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(AdvisorContainer.Fields["advisor_pendingcontacthelptext"].Value,true));
            this.SalutationLabel.Text = AdvisorContainer.Fields["advisor_pendingcontactsalutationlabel"].Value;
            this.FirstnameLabel.Text = AdvisorContainer.Fields["advisor_pendingcontactfirstnamelabel"].Value;
            this.SurnameLabel.Text = AdvisorContainer.Fields["advisor_pendingcontactsurnamelabel"].Value;
            this.EmailLabel.Text = AdvisorContainer.Fields["advisor_pendingcontactemaillabel"].Value;
            this.SubscribeDateLabel.Text = AdvisorContainer.Fields["advisor_pendingcontactsubscribedatelabel"].Value;
            this.SendingDateLabel.Text = AdvisorContainer.Fields["advisor_pendingcontactsendingdatelabel"].Value;
        }

        #region Data Access Layer
        private void LoadData()
        {
            System.Data.SqlClient.SqlParameter[] parameters = new System.Data.SqlClient.SqlParameter[1];

            parameters[0] = new System.Data.SqlClient.SqlParameter("@fkFormId", formId);

            DataSet ds = DB.GetDatasetSP("udsp_NL_Load_PendingContacts", parameters);

            // With at least one row the repeater shows the list. With no table or zero rows, the
            // no-pending message goes into IntroLabel and both the intro and the list are hidden.
            if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
            {
                this.rptContacts.DataSource = ds.Tables[0];
                this.rptContacts.DataBind();

                this.IntroH2.Visible = this.pnContacts.Visible = true;
            }
            else
            {
                this.IntroLabel.Text = msgNoPendingContact;
                this.IntroH2.Visible = this.pnContacts.Visible = false;
            }

        }
        #endregion


        protected void butSend_OnClick(object sender, EventArgs e)
        {
            // Several posted values named 'contactId' arrive joined by commas. A missing key
            // becomes empty and yields no ids, so no mail is sent.
            string postedContactIds = Request.Form["contactId"] ?? string.Empty;
            string[] ids = postedContactIds.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);

            Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact();
            DataTable pendingContacts = DB.GetDatasetSP("udsp_NL_Load_PendingContacts", new System.Data.SqlClient.SqlParameter[] { new System.Data.SqlClient.SqlParameter("@fkFormId", formId) }).Tables[0];
            
            foreach(string id in ids)
            {
                int contactId;
                // Only ids that parse and are still pending for this form are mailed. Example:
                // posted '12,ab,40' with only 12 pending mails contact 12; 'ab' fails parsing and
                // 40 matches no contact_id row. The filter text is built from the parsed integer.
                if (!int.TryParse(id, out contactId) || pendingContacts.Select("contact_id = " + contactId).Length == 0) continue;
                contact.Load(id);
                BuildEmail(contact, "nl_registration_E_" + formId, false);
            }

            Container advisorContainer = new Container();
            advisorContainer.LoadByName("customeradvisor_k_" + formId);
            // The confirmation text replaces the intro and ActivPanel is hidden, whether or not
            // any id was accepted.
            this.IntroH2.InnerHtml = HttpUtility.HtmlDecode(Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(advisorContainer.Fields["advisor_ConfirmSendActivationLink"].Value, true));
            this.ActivPanel.Visible = false;
        }

        /// <summary>
        /// Sends one mail to the contact from the labelling container named LoadLabellingName. It
        /// first records the enrolment date for the contact. It then sets the container's language
        /// from the contact's LanguageID, which int.Parse rejects if it is not numeric, before it
        /// reads Sender, Alias, Subject and Text. With AdditionalText true, the
        /// 'nl_registration_F_' container supplies the recipient and a leading text instead; this
        /// page passes false.
        /// </summary>
        private void BuildEmail(Renmenex.Contact.Contact Contact, string LoadLabellingName, bool AdditionalText)
        {
            // Labelling for internal Email
            this.UtilityCheck.UpdateDateEnrolment(Contact.ContactID);
            this.CULabelling.LoadByName(LoadLabellingName);

            if (Contact != null) this.CULabelling.LanguageCode = int.Parse(Contact.LanguageID);

            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
            SendMessage.Recipient = Contact.Email;
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["Subject"].Plaintext,true);

            CULabelling.Fields["Text"].IsMail = true;
            string AllTextBlocks = CULabelling.Fields["Text"].Plaintext;

            if (AdditionalText)
            {
                // Send Email to External Email Address
                this.CULabelling.LoadByName("nl_registration_F_" + formId);
                SendMessage.Recipient = CULabelling.Fields["Recipient"].Plaintext;
                AllTextBlocks = CULabelling.Fields["TextLabel"].Plaintext + AllTextBlocks;
            }

            string CustomerBaseURL = GetCurrentURL();

            AllTextBlocks = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(AllTextBlocks, true);

            SendMessage.Body = this.Address.ReplaceContact(Contact, AllTextBlocks, CustomerBaseURL, formId);
            SendMessage.Send();
        }

        /// <summary>
        /// Returns the request URL cut just after the folder that holds the page. Example: for a
        /// request ending in '/forms/Page.aspx?fi=5', the case-insensitive pattern matches at the
        /// slash before 'Page.aspx', and Substring keeps everything up to and including that slash.
        /// If there is no match, the URL is cut five characters before the first '.aspx'.
        /// </summary>
        private string GetCurrentURL()
        {
            System.Text.RegularExpressions.Regex r = new System.Text.RegularExpressions.Regex("/[a-z0-9]+.aspx", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
            string CurrentUrl = Request.Url.ToString();
            System.Text.RegularExpressions.Match match = r.Match(CurrentUrl);
            if (match.Success)
            {
                CurrentUrl = CurrentUrl.Substring(0, match.Index + 1);
            }
            else
            {
                int last = CurrentUrl.IndexOf(".aspx");
                CurrentUrl = CurrentUrl.Substring(0, last - 5);
            }
            return CurrentUrl;
        }
    }
}
