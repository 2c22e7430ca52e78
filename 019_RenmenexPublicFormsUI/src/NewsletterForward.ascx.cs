/*
 * Lets a newsletter reader forward a delivered newsletter to another email address. Page_Load
 * reads the delivery id and contact from the query string, loads the contact, sets the label
 * language and fills every caption, and records a click only on the first request. On a valid
 * submit, SendButton_Click writes an HTML archive file for the delivery, BuildEmail composes and
 * sends the mail from the form fields, and a forward count is saved. CULabelling is shared by all
 * methods, and each Fields read follows a LoadByName of the set that holds that field, so the
 * order of loads and reads matters.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Renmenex.PublicForms.UI
{
	public class NewsletterForward : System.Web.UI.UserControl
	{
	
		protected Renmenex.ContentUpdate.Language CULanguage;
		protected Renmenex.ContentUpdate.Field CULabelling;
		/// <summary>
		/// Loaded in Page_Load on every request; supplies the label language, the sender address in
		/// the subject and the placeholder values in the body.
		/// </summary>
		protected Renmenex.Contact.Contact Contact;
		protected Renmenex.ContentUpdate.Page CUPage;
		protected DataSet DSContact;
		protected DataSet DSNewsletter;
		protected DataSet DSOrder;

		protected System.Web.UI.WebControls.Label TitleLabel;
	
		protected string lblSenderText;
		protected string lblRecipientText;
		protected string lblCommentText;
		protected string lblThanks;
		protected string setUser;
		/// <summary>
		/// Delivery id from the "nd" query value, "0" when absent; it names the archive file and is
		/// passed to every delivery call.
		/// </summary>
		protected string NDID;
		protected string ContactID;

		protected System.Web.UI.HtmlControls.HtmlGenericControl MessageInfo;
		protected System.Web.UI.HtmlControls.HtmlGenericControl MessageLabel;
		protected System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
		protected System.Web.UI.WebControls.Label Recipient1Label;
		protected System.Web.UI.WebControls.Literal RecipientLabel;
		protected System.Web.UI.WebControls.RequiredFieldValidator RecipientValidator;
		protected System.Web.UI.WebControls.RegularExpressionValidator revEmail;
		protected System.Web.UI.WebControls.TextBox RecipientTextBox;
		protected System.Web.UI.WebControls.Label Subject1Label;
		protected System.Web.UI.WebControls.Literal SubjectLabel;
		protected System.Web.UI.WebControls.RequiredFieldValidator SubjectValidator;
		protected System.Web.UI.WebControls.TextBox SubjectTextBox;
		protected System.Web.UI.WebControls.Label Comment1Label;
		protected System.Web.UI.WebControls.Literal CommentLabel;
		protected System.Web.UI.WebControls.TextBox CommentTextBox;
		protected System.Web.UI.WebControls.Button butSend;
	
		private Address Address = new Address();
		private Utility Utility = new Utility();
		private UtilityCheck UtilityCheck = new UtilityCheck();
		private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();

		protected void Page_Load(object sender, System.EventArgs e)
		{
			Contact = new Renmenex.Contact.Contact();
			CULanguage = new Renmenex.ContentUpdate.Language();
			CULabelling = new Renmenex.ContentUpdate.Field();

			// A missing "nd" becomes "0", and the check alone decides whether that passes; any id
			// it rejects sends the browser to the error page.
			NDID = Utility.GetQueryString("nd", "0");
			if (!UtilityCheck.CheckNewsletterDeliveryID(NDID))
			{
				Response.Redirect("ErrorPage.aspx");
            }

			// The "ci" and "co" query values go through the read-permission check, and its result,
			// not the raw "ci", is the id that gets loaded.
			ContactID = UtilityCheck.CheckContactPermission(Utility.GetQueryString("ci", "0"), Utility.GetQueryString("co", ""), Permission.read);
			Contact.Load(ContactID);

			// Must run before Labelling so every label set loaded afterwards comes in the
			// contact's language.
			CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));

			this.Labelling();
	
			// Hidden on every request; only a successful SendButton_Click makes it visible.
			MessageInfo.Visible = false;

			// Loaded after Labelling for the UserForward text; the click is saved only on the
			// first request, so postbacks from the form are not counted again.
			CULabelling.LoadByName("user_info");
			if (!Page.IsPostBack) Utility.SaveDeliveryClick(NDID, "-12", ContactID, "102", CULabelling.Fields["UserForward"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));
		}
	  
		protected void Labelling()
		{	  
			CULabelling.LoadByName("user_forward_B");

			RecipientLabel.Text = CULabelling.Fields["RecipientLabel"].Value;
			// One field text serves as the caption and as the message of both recipient
			// validators.
			RecipientValidator.ErrorMessage = CULabelling.Fields["RecipientLabel"].Value;
			revEmail.ErrorMessage = CULabelling.Fields["RecipientLabel"].Value;
			SubjectLabel.Text = CULabelling.Fields["SubjectLabel"].Value;
			SubjectValidator.ErrorMessage = CULabelling.Fields["SubjectLabel"].Value;
			CommentLabel.Text = CULabelling.Fields["CommentLabel"].Value;
			MessageLabel.InnerHtml = CULabelling.Fields["MessageLabel"].Value;
			butSend.Text = CULabelling.Fields["SendButton"].Value;
			ValidationSummary1.HeaderText = CULabelling.Fields["HeaderText"].Value;

			// Defaults are set only on the first request, so a postback keeps what the user typed.
			if (!IsPostBack)
			{
				SubjectTextBox.Text = CULabelling.Fields["SubjectTextBox"].Value;
				CommentTextBox.Text = CULabelling.Fields["CommentTextBox"].Value;
			}

			CULabelling.LoadByName("Message_Labelling");
			revEmail.ErrorMessage = revEmail.ErrorMessage + " " + CULabelling.Fields["Korrekt"].Value;
		}

		protected void SendButton_Click(object sender, System.EventArgs e)
		{
			if (Page.IsValid)
			{
				Int32 port = Request.Url.Port;
				String protokoll = "https";
				// The link base always uses "https" and the current host; it reaches BuildEmail as
				// AttachementVirtual for the [ForwardURL] placeholder.
				string PublicURL = Renmenex.PublicForms.UI.Utility.GetDeliveryPublicArUrl(protokoll, Request.Url.Host, NDID);
				string AttachementPysical = Renmenex.PublicForms.UI.Utility.GetDeliveryArPhysical(NDID);

				MessageInfo.Visible = true;
				
				CULabelling.LoadByName("user_forward_mail_B");
	
				string SubscribeIntro = CULabelling.Fields["SubscribeIntro"].Value;
				SubscribeIntro = SubscribeIntro + "<br/><br/><a href=\"" + CULabelling.Fields["SubscribeURL"].Value + "\" class=\"alink\" target=\"_new\">" + CULabelling.Fields["SubscribeLabel"].Value + "</a>";
				string Salutation = CULabelling.Fields["SalutationLabel"].Value;
	
				string AttachementPath = "";
				AttachementPath = Renmenex.PublicForms.UI.Utility.GetDeliveryArchivePath(NDID);
	
				// Example: label "News/Letter.v" with NDID "42" gives "News/Letter.v_42", and the
				// replacements below turn it into "NewsLettervv_42"; dots are removed, so ".html"
				// is appended only where the file is used.
				string file = CULabelling.Fields["AttachementLabel"].Value + "_" + NDID;

				file = file.Replace("&", "");
				file = file.Replace("%", "");
				file = file.Replace("'", "");
				file = file.Replace("\"", "");
				file = file.Replace("/", "");
				file = file.Replace(".", "");

				// Runs before BuildEmail, which links to and may attach the same name under
				// AttachementPysical with ".html" added.
				Utility.BuildAttachement(SubscribeIntro, Salutation, file, AttachementPath, AttachementPysical, NDID, "utf-8");

				bool SendAttachement = false;
				// Only the exact text "1" turns the attachment on; any other value, including
				// empty, leaves it off.
				if (CULabelling.Fields["SendAttachement"].Value == "1")
				{
					SendAttachement = true;
				}

				// SubscribeURL is read here, while "user_forward_mail_B" is still loaded, because
				// BuildEmail loads a different set first thing.
				BuildEmail(file, CULabelling.Fields["SubscribeURL"].Value, AttachementPysical, SendAttachement, PublicURL);
				Utility.SaveDeliveryChangeCount(NDID, "-12", ContactID);
				// Only the recipient is cleared, so another send needs a new address while subject
				// and comment stay filled.
				RecipientTextBox.Text = "";
			}
		}
		
		private void BuildEmail(string file, string SubscribeURL, string AttachementPysical, bool SendAttachement, string AttachementVirtual)
		{
			CULabelling.LoadByName("user_forward_mail_A");
			
			SendMessage.Sender = CULabelling.Fields["SenderLabel"].Plaintext;
			SendMessage.SenderAlias = CULabelling.Fields["AliasLabel"].Plaintext;
	
			SendMessage.Recipient = RecipientTextBox.Text;
			SendMessage.RecipientAlias = "";
			// The forwarding contact's stored email is appended in parentheses so the recipient
			// sees who sent it.
			SendMessage.Subject = SubjectTextBox.Text + " (" + Contact.Email + ")";
	
			// The footer placeholders are replaced after joining, so the user's comment text can
			// also contain them and will be replaced too.
			string Signatur = CommentTextBox.Text + "\n\n" + CULabelling.Fields["FooterLabel"].Plaintext;
			Signatur = Signatur.Replace("[ForwardURL]", AttachementVirtual + file + ".html");
			Signatur = Signatur.Replace("[SubscribeURL]", SubscribeURL);
			SendMessage.Body = Address.ReplaceContact(Contact, Signatur, "", "");
	
			if (SendAttachement)
			{
				// Set only when enabled; otherwise the mail carries just the [ForwardURL] link.
				SendMessage.AttachementPath = AttachementPysical + file + ".html";
			}

			SendMessage.Send();
		}
	}
}
