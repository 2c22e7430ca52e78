/*
 * Renders a login box whose texts come from two content-update labelling sets, logs a contact in
 * with forms authentication, and offers a second panel that mails a contact's data after matching
 * a user name and e-mail address. Page_Load runs on every request before any button handler. It
 * rebuilds the labelling objects, picks the language and hides both message areas and the send
 * panel, so each handler must switch on again whatever it wants shown. Address.CheckUserEMail
 * decides both flows, with "0" meaning no match. A match loads the shared Contact field, which
 * BuildEmail then reads.
 */
namespace Renmenex.PublicForms.UI
{
    using System;

    public class WebLogin : System.Web.UI.UserControl
    {
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.Contact.Contact Contact;
        protected string RegistrationURL;
        protected string Language;
        protected string ContactID;
        protected string LoginMessage;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MessageInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl MessageLabel;
        protected System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl InfoLabel;
        protected System.Web.UI.WebControls.Label User1Label;
        protected System.Web.UI.WebControls.Literal UserLabel;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvUsername;
        protected System.Web.UI.WebControls.TextBox UserTextBox;
        protected System.Web.UI.WebControls.Label Password1Label;
        protected System.Web.UI.WebControls.Literal PasswordLabel;
        protected System.Web.UI.WebControls.RequiredFieldValidator rfvPassword;
        protected System.Web.UI.WebControls.TextBox PasswordTextBox;
        protected System.Web.UI.WebControls.Button LoginButton;
        protected System.Web.UI.WebControls.LinkButton SendLinkButton;
        protected System.Web.UI.HtmlControls.HtmlGenericControl RegistrationLabel;
        protected System.Web.UI.WebControls.LinkButton RegistrationLink;
        protected System.Web.UI.WebControls.Panel SendPanel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl SendTitleLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl SendMessageInfo;
        protected System.Web.UI.HtmlControls.HtmlGenericControl SendMessageLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl SendInfoLabel;
        protected System.Web.UI.HtmlControls.HtmlGenericControl SendUserLabel;
        protected System.Web.UI.WebControls.TextBox SendUserTextBox;
        protected System.Web.UI.HtmlControls.HtmlGenericControl SendEMailLabel;
        protected System.Web.UI.WebControls.TextBox SendEMailTextBox;
        protected System.Web.UI.WebControls.Button SendOKButton;
        protected System.Web.UI.WebControls.Button SendNOKButton;

        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();

        protected void Page_Load(object sender, EventArgs e)
        {           
            Contact = new Renmenex.Contact.Contact();
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new Renmenex.ContentUpdate.Field();

            // The "ln" parameter, when present at all, overrides "lang". With neither, an empty
            // string is handed to GetActiveLanguage, whose result is then converted with
            // Convert.ToInt32.
            Language = Utility.GetQueryString("lang", "");
            if (Request.QueryString["ln"] != null)
            {
                Language = Utility.GetQueryString("ln", "");
            }
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Language));

            // Labelling runs before any click handler, so RegistrationURL and LoginMessage are
            // filled by the time RegistrationLink_Click or LoginButton_Click reads them.
            Labelling();

            // Reset on every request, postbacks included. SendLinkButton_Click, LoginButton_Click
            // and SendOKButton_Click run afterwards and re-show what they need.
            SendPanel.Visible = false;
            MessageInfo.Visible = false;
            SendMessageInfo.Visible = false;
        }

        /// <summary>
        /// Fills every visible text from two labelling sets in turn. Each LoadByName replaces the
        /// Fields read after it, so the two blocks must stay in this order, and no field of the
        /// first set can be read after the second load.
        /// </summary>
        private void Labelling()
        {
            // LoginPanel
            CULabelling.LoadByName("web_login_b_1");
            InfoLabel.InnerHtml = CULabelling.Fields["InfoLabel"].Value;
            PasswordLabel.Text = CULabelling.Fields["PasswordLabel"].Value;
            // The field caption doubles as the validator's error message, so the validation
            // summary lists the names of the empty fields under the FillMessage header.
            rfvPassword.ErrorMessage = CULabelling.Fields["PasswordLabel"].Value;
            UserLabel.Text = CULabelling.Fields["UserLabel"].Value;
            rfvUsername.ErrorMessage = CULabelling.Fields["UserLabel"].Value;
            LoginButton.Text =
                Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["LoginButton"].Value, true);
            SendLinkButton.Text =
                Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["SendLinkButton"].Value, true);
            RegistrationLabel.InnerHtml = CULabelling.Fields["RegistrationLabel"].Value;
            RegistrationLink.Text =
                Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["RegistrationLink"].Value, true);
            RegistrationURL = CULabelling.Fields["RegistrationURL"].Value;
            ValidationSummary1.HeaderText = CULabelling.Fields["FillMessage"].Value;
            // This is the text MessageInfo shows after a successful send. LoginButton_Click
            // overwrites it with LoginMessage when a login fails.
            MessageLabel.InnerHtml = CULabelling.Fields["SendMessage"].Value;
            // Kept in a field rather than a control so that LoginButton_Click can show it later.
            LoginMessage = CULabelling.Fields["LoginMessage"].Value;

            // SendPanel
            CULabelling.LoadByName("web_login_c_1");
            SendTitleLabel.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            SendInfoLabel.InnerHtml = CULabelling.Fields["InfoLabel"].Value;
            SendEMailLabel.InnerHtml = CULabelling.Fields["EMailLabel"].Value;
            SendUserLabel.InnerHtml = CULabelling.Fields["UserLabel"].Value;
            SendOKButton.Text =
                Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["OKButton"].Value, true);
            SendNOKButton.Text =
                Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["NOKButton"].Value, true);
            SendMessageLabel.InnerHtml = CULabelling.Fields["SendMessageLabel"].Value;
        }

        protected void SendLinkButton_Click(object sender, EventArgs e)
        {
            SendPanel.Visible = true;
        }

        protected void LoginButton_Click(object sender, EventArgs e)
        {
            // IsValid reflects the two RequiredFieldValidators, so both boxes must be non-empty
            // before any lookup happens.
            if (Page.IsValid)
            {
                ContactID = "0";
                // The password box is passed as the second argument, the same slot
                // SendOKButton_Click fills with an e-mail address.
                ContactID = Address.CheckUserEMail(UserTextBox.Text, PasswordTextBox.Text);

                if (ContactID != "0")
                {
                    Contact.Load(ContactID);
                    // Issues a non-persistent cookie carrying the contact ID as the authenticated
                    // name. GetRedirectUrl then yields the ReturnUrl query value or the configured
                    // default page.
                    System.Web.Security.FormsAuthentication.SetAuthCookie(Contact.ContactID, false);
                    Response.Redirect(System.Web.Security.FormsAuthentication.GetRedirectUrl(Contact.Email, false));
                }
                else
                {
                    // InnerText writes the message as encoded plain text, replacing the HTML that
                    // Labelling put there.
                    MessageLabel.InnerText = LoginMessage;
                    MessageInfo.Visible = true;
                }
            }
        }

        protected void RegistrationLink_Click(object sender, EventArgs e)
        {
            Response.Redirect(RegistrationURL);
        }

        protected void SendNOKButton_Click(object sender, EventArgs e)
        {
            SendPanel.Visible = false;
        }

        protected void SendOKButton_Click(object sender, EventArgs e)
        {
            // Both boxes must hold text. An empty one gives the same error display as a failed
            // match.
            if (SendEMailTextBox.Text != "" && SendUserTextBox.Text != "")
            {
                ContactID = "0";
                ContactID = Address.CheckUserEMail(SendUserTextBox.Text, SendEMailTextBox.Text);

                if (ContactID != "0")
                {
                    Contact.Load(ContactID);
                    // Contact must be loaded before BuildEmail, which addresses the mail to
                    // Contact.Email and fills its body from the contact.
                    BuildEmail();
                    // MessageInfo shows the SendMessage text that Labelling placed in
                    // MessageLabel. The send panel stays hidden, as Page_Load left it.
                    MessageInfo.Visible = true;
                }
                else
                {
                    SendMessageInfo.Visible = true;
                    // Page_Load hid the panel, so it is re-opened to let the user correct the
                    // entries.
                    SendPanel.Visible = true;
                }
            }
            else
            {
                SendMessageInfo.Visible = true;
                SendPanel.Visible = true;
            }
        }

        /// <summary>
        /// Loads a third labelling set, which replaces the login texts in CULabelling for the rest
        /// of the request, and reads its fields as Plaintext rather than Value. The body is the
        /// "Text" template run through Address.ReplaceContact with the loaded contact.
        /// </summary>
        private void BuildEmail()
        {
            CULabelling.LoadByName("web_login_mail_1");
            SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;  
            SendMessage.Recipient = this.Contact.Email;
            SendMessage.RecipientAlias = "";
            SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;
            string textmail = CULabelling.Fields["Text"].Plaintext;
            SendMessage.Body = Address.ReplaceContact(this.Contact, textmail, "", "");
            SendMessage.Send();
        }
    }
}
