/*
 * Shows a login form for a newsletter contact named in the query string, plus a button that mails
 * that contact a stored message. Page_Load loads the contact through the permission check,
 * pre-fills the email box, sets the label language and fills all captions from two label sets.
 * LoginButton_Click compares the typed password with the contact's stored one; on a match it sets
 * a forms-authentication cookie and redirects, and otherwise shows the failure text kept from
 * Labelling. SendOKButton_Click sends the "user_login_mail" text to the contact's own stored
 * address.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace Renmenex.PublicForms.UI
{
	public class NewsletterLogin : System.Web.UI.UserControl
	{
		protected Renmenex.ContentUpdate.Language CULanguage;
		protected Renmenex.ContentUpdate.Field CULabelling;
		protected Renmenex.Contact.Contact Contact;
		
		protected string Language;
		/// <summary>
		/// Kept from "user_login_B" so LoginButton_Click can show it after Labelling has moved
		/// CULabelling to "user_login_C".
		/// </summary>
		protected string LoginMessage;
		protected string Code;

		protected System.Web.UI.HtmlControls.HtmlGenericControl MessageInfo;
		protected System.Web.UI.HtmlControls.HtmlGenericControl MessageLabel;
		protected System.Web.UI.WebControls.ValidationSummary ValidationSummary1;
		protected System.Web.UI.WebControls.Literal InfoLabel;
		protected System.Web.UI.HtmlControls.HtmlGenericControl EMailLabel;
		protected System.Web.UI.WebControls.TextBox EMailTextBox;
		protected System.Web.UI.WebControls.Label Password1Label;
		protected System.Web.UI.WebControls.Literal PasswordLabel;
		protected System.Web.UI.WebControls.RequiredFieldValidator rfvPassword;
		protected System.Web.UI.WebControls.TextBox PasswordTextBox;
		protected System.Web.UI.WebControls.Button LoginButton;
		
		protected System.Web.UI.HtmlControls.HtmlGenericControl SendTitleLabel;
		protected System.Web.UI.HtmlControls.HtmlGenericControl SendInfoLabel;
		protected System.Web.UI.WebControls.Button SendOKButton;

		private Address Address = new Address();
		private Utility Utility = new Utility();
		private UtilityCheck UtilityCheck = new UtilityCheck();
		private Renmenex.MessageHandler.SendMessage SendMessage = new Renmenex.MessageHandler.SendMessage();

		protected void Page_Load(object sender, System.EventArgs e)
		{
			Contact = new Renmenex.Contact.Contact();
			CULanguage = new Renmenex.ContentUpdate.Language();
			CULabelling = new Renmenex.ContentUpdate.Field();

			// Loaded on every request, postbacks included, so both button handlers find Contact
			// filled.
			Contact.Load(UtilityCheck.CheckContactPermission(Utility.GetQueryString("ci", "0"), Utility.GetQueryString("co", ""), Permission.read));
			// Overwritten on every request, so an address typed into the box is replaced by the
			// stored one.
			EMailTextBox.Text = Contact.Email;

			// Must run before Labelling so both label sets load in the contact's language.
			CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));

			this.Labelling();
	
			MessageInfo.Visible = false;
		}
	  
		private void Labelling()
		{	  
			CULabelling.LoadByName("user_login_B");

			InfoLabel.Text = CULabelling.Fields["InfoLabel"].Value;
			PasswordLabel.Text = CULabelling.Fields["PasswordLabel"].Value;
			EMailLabel.InnerHtml = CULabelling.Fields["EMailLabel"].Value;
			LoginButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["LoginButton"].Value, true);
			ValidationSummary1.HeaderText = CULabelling.Fields["FillMessage"].Value;
			MessageLabel.InnerHtml = CULabelling.Fields["SendMessage"].Value;
			LoginMessage = CULabelling.Fields["LoginMessage"].Value;

			// This set also has an InfoLabel field, distinct from the one read above; it fills the
			// send section.
			CULabelling.LoadByName("user_login_C");
			SendTitleLabel.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
			SendInfoLabel.InnerHtml = CULabelling.Fields["InfoLabel"].Value;
			SendOKButton.Text = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["OKButton"].Value, true);
		}

		protected void LoginButton_Click(object sender, System.EventArgs e)
		{
			if (Page.IsValid)
			{
				// Exact, case-sensitive string equality against the stored value; an empty stored
				// password never matches because the validator rejects an empty entry.
				if (Contact.Password == PasswordTextBox.Text)
				{
					// The cookie carries ContactID as the user name and is not persistent;
					// GetRedirectUrl returns the ReturnUrl query value or the configured default
					// page.
					FormsAuthentication.SetAuthCookie(Contact.ContactID, false);
					Response.Redirect(FormsAuthentication.GetRedirectUrl(Contact.Email, false));
				}
				else
				{
					// InnerText encodes the text and replaces the "SendMessage" HTML set in
					// Labelling.
					MessageLabel.InnerText = LoginMessage;
					MessageInfo.Visible = true;
				}
			}
		}

		protected void SendOKButton_Click(object sender, System.EventArgs e)
		{
			CULabelling.LoadByName("user_login_mail");
		
			SendMessage.Sender = CULabelling.Fields["Sender"].Plaintext;
			SendMessage.SenderAlias = CULabelling.Fields["Alias"].Plaintext;
	
			// Always the stored address, not the text box, so the mail only reaches the contact
			// loaded in Page_Load.
			SendMessage.Recipient = Contact.Email; 
			SendMessage.RecipientAlias = "";
			SendMessage.Subject = CULabelling.Fields["Subject"].Plaintext;

			string Body = CULabelling.Fields["Text"].Plaintext;
			SendMessage.Body = Address.ReplaceContact(Contact, Body, "", "");
		
			SendMessage.Send();
		}
	}
}
