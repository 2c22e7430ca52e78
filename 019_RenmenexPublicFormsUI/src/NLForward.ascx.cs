using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Renmenex.Contact.UI.Controls;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// The forward form. Sends a e-mail with forward information (recipient, comment, subject)
    /// </summary>
    public partial class NLForward : System.Web.UI.UserControl
    {
        /// <summary>
        /// Instance of ContentUpdate.Field, used to load texts from database
        /// </summary>
        protected Renmenex.ContentUpdate.Field CULabelling;
        /// <summary>
        /// Instance of ContentUpdate.Language, used to load languages from database
        /// </summary>
        protected Renmenex.ContentUpdate.Language CULanguage;
        /// <summary>
        /// Instance of Contact.Contact, used to load contacts from database
        /// </summary>
        protected Renmenex.Contact.Contact Contact;
        /// <summary>
        /// Instance of ContentUpdate.Page, used to load pages from database
        /// </summary>
        protected Renmenex.ContentUpdate.Page CUPage;
        /// <summary>
        /// Instance of Utility
        /// </summary>
        private Utility Utility = new Utility();
        /// <summary>
        /// Instance of Address
        /// </summary>
        private Address Address = new Address();
        /// <summary>
        /// Instance of UtilityCheck
        /// </summary>
        private UtilityCheck UtilityCheck = new UtilityCheck();
        /// <summary>
        /// Instance of MessageHandler.SendMessage
        /// </summary>
        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();
        /// <summary>
        /// language code, will be set by the parent page
        /// </summary>
        public int FormLang;
        /// <summary>
        /// label of the newsletter form, will be set by the parent page
        /// </summary>
        public string FormLabel;
        /// <summary>
        /// ID of the newsletter delivery, will be set by the parent page.
        /// </summary>
        /// <remarks>
        /// "0" or empty, if the newsletter is not being sent as a delivery
        /// </remarks>
        public string NLDeliveryID;
        /// <summary>
        /// ID of the notification delivery, will be set by the parent page
        /// </summary>
        /// <remarks>
        /// "0" or empty, if the newsletter is not being sent as a delivery
        /// </remarks>
        public string NotificationDeliveryID;
        /// <summary>
        /// ID of the contact, will be set by the parent page
        /// </summary>
        public string ContactID;
        /// <summary>
        /// Dataset with the contactemployer data
        /// </summary>
        protected DataSet DSContact;

        /// <summary>
        /// Dataset with the newsletter data
        /// </summary>
        protected DataSet DSNewsletter;

        /// <summary>
        /// Dataset with the contactorder data
        /// </summary>
        protected DataSet DSOrder;
        /// <summary>
        /// Loads the texts in the current language
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {
            if (Visible)
            {
                Contact = new Renmenex.Contact.Contact();
                CULanguage = new ContentUpdate.Language();
                CULabelling = new ContentUpdate.Field();
                if (!UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
                {
                    Response.Redirect("er.aspx");
                }

                CULabelling.LanguageCode = FormLang;
                Labelling();

                if (UtilityCheck.CheckNewsletterDeliveryID(NLDeliveryID))
                {
                    CULabelling.LoadByName("nl_common_A_" + FormLabel);
                    if (!Page.IsPostBack) Utility.SaveDeliveryClick(NLDeliveryID, "-12", ContactID, "102", CULabelling.Fields["Forward"].Value, Utility.IsAdminClick(Request));
                }

                Contact.Load(ContactID);
                MessageInfo.Visible = false;
                if (!Page.IsPostBack)
                {
                    Page.Validate();
                    ValidationSummary1.Visible = false;
                }
                else
                {
                    ValidationSummary1.Visible = true;
                }

            }
        }
        /// <summary>
        /// Sets the form labels
        /// </summary>
        /// <remarks>
        /// All connected with helptext for the user
        /// </remarks>
        protected void Labelling()
        {
            CULabelling.LoadByName("nl_forward_A_" + FormLabel);
            TextLabel.InnerHtml = CULabelling.Fields["TextLabel"].Value;
            TextLabel.Visible = (TextLabel.InnerHtml == "" ? false : true);

            CULabelling.LoadByName("nl_forward_B_" + FormLabel);
            string helptext = CULabelling.Fields["AdviceToolTipLabel"].Value;

            RecipientLabel.Text = CULabelling.Fields["RecipientLabel"].Value;
            RecipientTextBox.ToolTip = CULabelling.Fields["RecipientLabel"].Value + helptext;
            RecipientValidator.ErrorMessage = CULabelling.Fields["RecipientLabel"].Value;
            revEmail.ErrorMessage = CULabelling.Fields["RecipientLabel"].Value;

            SubjectLabel.Text = CULabelling.Fields["SubjectLabel"].Value;
            SubjectTextBox.ToolTip = CULabelling.Fields["SubjectLabel"].Value + helptext;
            SubjectValidator.ErrorMessage = CULabelling.Fields["SubjectLabel"].Value;

            CommentLabel.Text = CULabelling.Fields["CommentLabel"].Value;
            CommentTextBox.ToolTip = CULabelling.Fields["CommentLabel"].Value;

            butSend.Text = CULabelling.Fields["SendButton"].Value;
            butSend.ToolTip = CULabelling.Fields["SendButton"].Value;

            MessageLabel.InnerHtml = CULabelling.Fields["InformationSentLabel"].Value;
            ValidationSummary1.HeaderText = CULabelling.Fields["AdviceHeaderLabel"].Value;

            if (!IsPostBack)
            {
                //with default get values subject and comment for contact
                SubjectTextBox.Text = CULabelling.Fields["SubjectTextBox"].Value;
                CommentTextBox.Text = CULabelling.Fields["CommentTextBox"].Value;
            }
        }
        /// <summary>
        /// Sends the forward
        /// </summary>
        protected void SendButton_Click(object sender, EventArgs e)
        {
            if (Page.IsValid)
            {
                string httpsvstr = "https";
                string AttachementVirtual = Utility.GetDeliveryPublicArUrl(httpsvstr, Request.Url.Host, NLDeliveryID);
                string AttachementPysical = Utility.GetDeliveryArPhysical(NLDeliveryID);

                MessageInfo.Visible = true;

                CULabelling.LoadByName("nl_forward_mail_B_" + FormLabel);
                string AttachementText = CULabelling.Fields["SubscribeIntro"].Value;
                AttachementText = AttachementText + "<br/><br/><a href=\"" + CULabelling.Fields["SubscribeURL"].Value + "\" class=\"alink\" target=\"_new\">" + CULabelling.Fields["SubscribeLabel"].Value + "</a>";
                string AttachementSalutation = CULabelling.Fields["SalutationLabel"].Value;
                string AttachementEncoding = CULabelling.Fields["EncodingLabel"].Value;

                string archivePath = "";
                archivePath = Utility.GetDeliveryArchivePath(NLDeliveryID);
                string file = CULabelling.Fields["AttachementLabel"].Value + "_" + NLDeliveryID;
                file = file.Replace("&", "");
                file = file.Replace("%", "");
                file = file.Replace("'", "");
                file = file.Replace("\"", "");
                file = file.Replace("/", "");
                file = file.Replace(".", "");
                Utility.BuildAttachement(AttachementText, AttachementSalutation, file, archivePath, AttachementPysical, NLDeliveryID, AttachementEncoding);

                bool sendAttachement = false;
                if (CULabelling.Fields["SendAttachement"].Value == "1")
                {
                    sendAttachement = true;
                }

                BuildEmail(file, CULabelling.Fields["SubscribeURL"].Value, AttachementPysical, sendAttachement, AttachementVirtual);

                Utility.SaveDeliveryChangeCount(NLDeliveryID, "-12", ContactID);
                RecipientTextBox.Text = "";
            }
        }
        /// <summary>
        /// Builds the adress, subject and body of forward email and sends 
        /// </summary>
        /// <param name="file">location and file name of attachement</param>
        /// <param name="SubscribeURL">the subscription URL</param>
        /// <param name="AttachementPysical">Be aware of the difference between Utility.GetVirtualPath</param>
        /// <param name="SendAttachement">check, if attachement should be added</param>
        /// <param name="AttachementVirtual">Be aware of the difference between Utility.GetVirtualPath</param>
        private void BuildEmail(string file, string SubscribeURL, string AttachementPysical, bool SendAttachement, string AttachementVirtual)
        {
            CULabelling.LoadByName("nl_forward_mail_A_" + FormLabel);
            SendMessage.Sender = CULabelling.Fields["SenderLabel"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["AliasLabel"].Plaintext;

            SendMessage.Recipient = RecipientTextBox.Text;
            SendMessage.RecipientAlias = "";

            SendMessage.Subject = SubjectTextBox.Text;

            string body = CommentTextBox.Text + "\n\n" + CULabelling.Fields["BodyLabel"].Plaintext;
            body = body.Replace("[ForwardURL]", AttachementVirtual + file + ".html");
            body = body.Replace("[SubscribeURL]", SubscribeURL);
            SendMessage.Body = Address.ReplaceContact(Contact, body, "", FormLabel);

            if (SendAttachement)
            {
                SendMessage.AttachementPath = AttachementPysical + file + ".html";
            }
            SendMessage.Send();
        }
    }
}
