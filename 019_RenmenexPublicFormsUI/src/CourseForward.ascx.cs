/*
 * Renders a form through which a contact forwards a course delivery by email, and records the
 * visit and the forward against that delivery. Page_Load loads the contact from the p query value,
 * hides the confirmation message and fills the labels through Labelling. SendButton_Click builds
 * the HTML attachment via Utility.BuildAttachement, then BuildEmail composes and sends the mail
 * through SendMessage. The shared CULabelling object holds only the field set from its latest
 * LoadByName call, so every Fields lookup depends on which set was loaded just before it.
 */
namespace Renmenex.PublicForms.UI {
    using System;
    using System.Data;
    using System.Web;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    using System.IO;
    
    using Renmenex.ContentUpdate;
    using Contact = Renmenex.Contact.Contact;
    using Renmenex.PublicForms.UI;
    using System.Data.SqlClient;
    using System.Data.OleDb;
    using System.Web.Security;
    using System.Security.Principal;
    using System.Web.UI;
    
    public class CourseForward : System.Web.UI.UserControl
    {

        private Query  Query = new Query();
        private Renmenex.PublicForms.UI.Address Address = new Renmenex.PublicForms.UI.Address();
        private Renmenex.PublicForms.UI.Utility Utility = new Renmenex.PublicForms.UI.Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected Renmenex.ContentUpdate.Language   CULanguage;
        protected Renmenex.ContentUpdate.Field      CULabelling;
        protected Renmenex.Contact.Contact      Contact;
        protected Renmenex.ContentUpdate.Page       CUPage;

        protected DataSet DSContact;
        protected DataSet DSNewsletter;
        protected DataSet DSOrder;
        protected System.Web.UI.UserControl ClickCounter;
        
        protected string    Language;

        protected string    lblSenderText;
        protected string    lblRecipientText;
        protected string    lblCommentText;
        protected string    lblThanks;

        protected string    setUser;

        protected HtmlGenericControl            IntroLabel;
        protected HtmlGenericControl            MessageInfo;
        protected HtmlGenericControl            MessageLabel;
        protected ValidationSummary             ValidationSummary1;
        protected Label                         Recipient1Label;
        protected Literal                       RecipientLabel;
        protected RequiredFieldValidator        RecipientValidator;
        protected RegularExpressionValidator    revEmail;
        protected TextBox                       RecipientTextBox;
        protected Label                         Subject1Label;
        protected Literal                       SubjectLabel;
        protected RequiredFieldValidator        SubjectValidator;
        protected TextBox                       SubjectTextBox;
        protected Label                         Comment1Label;
        protected Literal                       CommentLabel;
        protected TextBox                       CommentTextBox;
        protected Button                        SendButton;

        private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();

        protected void Page_Load(object sender, System.EventArgs e)
        {
            this.Contact = new Renmenex.Contact.Contact();

            CULanguage      = new Renmenex.ContentUpdate.Language();
            CULabelling     = new Renmenex.ContentUpdate.Field();

            // NLDeliveryID and CourseExternalURL are read from this same Query instance only after
            // this call.
            this.Contact.Load(this.Query.CourseSettingsQuery(Request.QueryString["p"]));
            if ( this.Query.NLDeliveryID == "0" )
            {
                if(this.Visible == true)
                {
                    // When the delivery ID is "0" and the control is visible, the browser is sent
                    // to er.aspx. Response.Redirect with one argument ends the response, so the
                    // rest of Page_Load is not reached.
                    Response.Redirect("er.aspx");
                }
            }

            // This is reset on every request. SendButton_Click runs after Page_Load and switches
            // it back on only when a forward is sent.
            MessageInfo.Visible = false;

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(this.Contact.LanguageID));
            this.Labelling();

            // Klickcounter
            CULabelling.LoadByName("course_common_B");
            // The label set is switched to course_common_B because the click is recorded with its
            // CourseForward text. On postbacks, such as pressing Send, no click is saved.
            if (!this.Page.IsPostBack)  this.Utility.SaveDeliveryClick(this.Query.NLDeliveryID, "-12", this.Contact.ContactID, "102", CULabelling.Fields["CourseForward"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));

        }

        /// <summary>
        /// Applies texts from course_forward_B to the labels, validators and button on every
        /// request, then switches to Message_Labelling, which stays loaded when Labelling returns.
        /// </summary>
        private void Labelling()
        {
            // Dynamische Formulierungen
            CULabelling.LoadByName("course_forward_B");
            IntroLabel.InnerHtml        = CULabelling.Fields["IntroLabel"].Value;
            RecipientLabel.Text         = CULabelling.Fields["RecipientLabel"].Value;
            RecipientValidator.ErrorMessage       = CULabelling.Fields["RecipientLabel"].Value;
            // The e-mail format validator starts from the recipient label text here and gets the
            // Korrekt text appended below. Because it is reset on each call, the suffix is added
            // once per request.
            revEmail.ErrorMessage       = CULabelling.Fields["RecipientLabel"].Value;
            SubjectLabel.Text           = CULabelling.Fields["SubjectLabel"].Value;
            SubjectValidator.ErrorMessage         = CULabelling.Fields["SubjectLabel"].Value;
            CommentLabel.Text           = CULabelling.Fields["CommentLabel"].Value;
            MessageLabel.InnerHtml      = CULabelling.Fields["MessageLabel"].Value;
            SendButton.Text             = CULabelling.Fields["SendButton"].Value;
            ValidationSummary1.HeaderText         = CULabelling.Fields["HeaderText"].Value;

            // The default subject and comment are written only on the first load, so text typed by
            // the user survives the postback from the Send button.
            if(!this.IsPostBack)
            {
                SubjectTextBox.Text         = CULabelling.Fields["SubjectTextBox"].Value;
                CommentTextBox.Text         = CULabelling.Fields["CommentTextBox"].Value;
            }

            CULabelling.LoadByName("Message_Labelling");
            revEmail.ErrorMessage = revEmail.ErrorMessage + " " + CULabelling.Fields["Korrekt"].Value;
        }

        protected void SendButton_Click(object sender, System.EventArgs e)
        {
            if (this.Page.IsValid)
            {
                string   proto  = "https";

                string   NLDeliveryPublicArUrl    =   Renmenex.PublicForms.UI.Utility.GetDeliveryPublicArUrl(proto, Request.Url.Host, this.Query.NLDeliveryID);

                string AttachementPysical    =   Renmenex.PublicForms.UI.Utility.GetDeliveryArPhysical(this.Query.NLDeliveryID);

                // Meldung anzeigen
                MessageInfo.Visible = true;

                // Anhang bilden
                CULabelling.LoadByName("course_forward_mail_B");
                string SubscribeIntro    = CULabelling.Fields["SubscribeIntro"].Value;
                // Produces the intro text, two line breaks and an HTML link to the SubscribeURL
                // field, labelled with SubscribeLabel and opening in a new window.
                SubscribeIntro = SubscribeIntro + "<br/><br/>" + @"<a href=""" + CULabelling.Fields["SubscribeURL"].Value + @""" class=""alink"" target=""_new"">" + CULabelling.Fields["SubscribeLabel"].Value + "</a>";                

                string SalutationLabel =   CULabelling.Fields["SalutationLabel"].Value; 

                string ForwardArchivePath =   "";
                ForwardArchivePath    = Renmenex.PublicForms.UI.Utility.GetDeliveryArchivePath(this.Query.NLDeliveryID);

                // The file base name is the AttachementLabel text plus the delivery ID, with &, %,
                // quotes, slashes and dots removed. For example, the label "Course & Notes" with
                // ID 45 gives "Course  Notes_45". Since dots are stripped, the .html added in
                // BuildEmail is the only extension.
                string File =   CULabelling.Fields["AttachementLabel"].Value + "_" + this.Query.NLDeliveryID;                
                File = File.Replace("&", "");
                File = File.Replace("%", "");
                File = File.Replace("'", "");
                File = File.Replace("\"", "");
                File = File.Replace("/", "");
                File = File.Replace(".", "");
                          

                // SendAttachement is read after this call but before BuildEmail, which loads a
                // different label set. Reading it after BuildEmail would look it up in
                // course_forward_mail_A instead.
                this.Utility.BuildAttachement(SubscribeIntro, SalutationLabel , File, ForwardArchivePath, AttachementPysical, this.Query.NLDeliveryID, "");
                bool SendAttachement = false;
                if (CULabelling.Fields["SendAttachement"].Value == "1")
                {
                    SendAttachement = true;
                }
                BuildEmail(File, this.Query.CourseExternalURL, AttachementPysical, SendAttachement, NLDeliveryPublicArUrl);
                this.Utility.SaveDeliveryChangeCount(this.Query.NLDeliveryID, "-12", this.Contact.ContactID);

                RecipientTextBox.Text = "";
            }
        }

        /// <summary>
        /// Sender and alias come from course_forward_mail_A and the recipient from the form; the
        /// attachment path is set only when requested. The SubscribeURL parameter receives
        /// Query.CourseExternalURL, and AttachementVirtual receives the public archive URL built in
        /// SendButton_Click.
        /// </summary>
        private void BuildEmail(string File, string SubscribeURL, string AttachementPysical, bool SendAttachement , string AttachementVirtual)
        {
            CULabelling.LoadByName("course_forward_mail_A");
            SendMessage.Sender      = CULabelling.Fields["SenderLabel"].Plaintext;
            SendMessage.SenderAlias = CULabelling.Fields["AliasLabel"].Plaintext;

            SendMessage.Recipient   = RecipientTextBox.Text;
            SendMessage.RecipientAlias = "";

            SendMessage.Subject     = SubjectTextBox.Text + " (" + this.Contact.Email + ")";
            
            // Aktueller Link
            string SourceURL    	= Request.Url.ToString();
		    int iPos			        = SourceURL.IndexOf(".aspx");
		    // Cuts the request URL two characters before the first ".aspx". For a URL ending in
		    // "/ab.aspx?p=1", IndexOf finds the dot after "ab", and the result ends at the slash
		    // before "ab".
		    SourceURL			        = SourceURL.Substring(0, iPos - 2);

            // Body
            string body = CommentTextBox.Text + "\n\n" + CULabelling.Fields["BodyLabel"].Plaintext;
            // [ForwardURL] becomes the public archive URL plus the sanitised file name and .html,
            // so the base "Course_45" gives ".../Course_45.html". [CourseExternalURL] becomes the
            // external course URL.
            body = body.Replace("[ForwardURL]", AttachementVirtual + File + ".html");            
            body = body.Replace("[CourseExternalURL]", SubscribeURL);

            // Contact placeholders are filled by Address.ReplaceContact after the two replacements
            // above, with the trimmed page URL as its third argument.
            SendMessage.Body = this.Address.ReplaceContact(this.Contact, body, SourceURL, "" );

            // Attachement
            if (SendAttachement == true)
            {
                // Pfad angeben
                SendMessage.AttachementPath   = AttachementPysical +   File + ".html";
            }

            SendMessage.Send();
 
           
        }
    }
}
