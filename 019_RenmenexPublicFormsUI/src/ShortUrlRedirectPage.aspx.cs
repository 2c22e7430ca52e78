/*
 * Resolves a short link to its stored target, records the click and redirects the browser there. A
 * positive numeric "ndc" value selects the notification path: on first load it looks up "su" for
 * that delivery contact and saves the click with an admin flag. Any other "ndc" selects the
 * newsletter path. That path looks up "su" alone and, when "ci" is given, loads the contact, fills
 * placeholders in the target and logs a delivery click. It then loads the "click_target" labelling
 * for the intro text. Both paths end the same way: the forward link shows the target, and a
 * non-empty target triggers Response.Redirect.
 */
using System;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.PublicForms.UI
{
	/// <summary>
	/// Newsletter links page
	/// </summary>
	public class ShortUrlRedirectPage : System.Web.UI.Page
	{
		private Utility Utility = new Utility();
		protected string RedirectURL = "";
		/// <summary>
		/// These "0" defaults remain when the newsletter lookup finds no row. They are then what
		/// the click log and the "[DeliveryID]" replacement receive.
		/// </summary>
		protected string NewsletterDeliveryID = "0";
		protected string ObjectID = "0";
		protected string ContactID;
		/// <summary>
		/// Filled from the loaded contact. It stays empty when no contact is loaded, and that empty
		/// value is what GetActiveLanguage receives.
		/// </summary>
		protected string Language = "";

		protected string ShortURLID;
		protected string NotificationDeliveryContactId;

		protected Renmenex.Contact.Contact Contact;
		protected Language CULanguage;
		protected Field CULabelling;
		protected HtmlHead head;
		protected HtmlForm form1;
		protected HtmlGenericControl TitleH1;
		protected HtmlGenericControl IntroH2;
		protected HyperLink ForwardHyperLink;
		protected HtmlGenericControl FooterDiv;

		#region PageLoad
		protected void Page_Load(object sender, System.EventArgs e)
		{
			ShortURLID = this.Utility.GetQueryString("su", "");
			NotificationDeliveryContactId = this.Utility.GetQueryString("ndc", "");

			int iNotificationDeliveryContactId = 0;

			// A failed parse and values of zero or below both fall through to the newsletter path,
			// so "ndc=abc" and "ndc=0" behave as if no notification id were given.
			if (int.TryParse(NotificationDeliveryContactId, out iNotificationDeliveryContactId) && iNotificationDeliveryContactId > 0)
			{
				// On a postback in this path nothing is looked up. RedirectURL stays empty, so no
				// redirect happens.
				if (!this.Page.IsPostBack)
				{
					bool shortUrlFound = false;
					int notificationDataShortUrlId = 0;

					using (SqlDataReader reader = this.Utility.GetNotificationShortUrl(ShortURLID, iNotificationDeliveryContactId))
					{
						if (reader.Read())
						{
							shortUrlFound = true;
							// A non-numeric id leaves notificationDataShortUrlId at 0, and the
							// click is still saved with that value.
							int.TryParse(reader["NOTIFY_Data_ShortURL_id"].ToString(), out notificationDataShortUrlId);

							RedirectURL = reader["Redirect"].ToString();
						}
						reader.Close();
					}
					
					if (shortUrlFound)
					{
						// Only an "admin" value of "1" marks the click as an admin click. An
						// absent or different value gives false.
						bool admin = (this.Utility.GetQueryString("admin", string.Empty).Equals("1", StringComparison.OrdinalIgnoreCase));
						this.Utility.SaveNotificationDeliveryClick(iNotificationDeliveryContactId, notificationDataShortUrlId, admin);
					}
				}
			}
			else
			{
				//Load Contact
				this.Contact = new Renmenex.Contact.Contact();
				this.CULanguage = new Language();
				this.CULabelling = new Field();
				ContactID = this.Utility.GetQueryString("ci", "");
				int shortURLID = 0;

				// When no row is found, every value keeps its default: RedirectURL is empty,
				// shortURLID is 0 and both ids are "0".
				using (SqlDataReader reader = this.Utility.GetShortURLInfo(ShortURLID))
				{
					if (reader.Read())
					{
						shortURLID = Convert.ToInt32(reader["id"].ToString());
						RedirectURL = reader["redirect"].ToString();
						NewsletterDeliveryID = reader["fk_newsletterdelivery_id"].ToString();
						ObjectID = reader["fk_obj_id"].ToString();
					}
					reader.Close();
				}
				// log the Click in Database
				if (ContactID != "")
				{
					// Any failure while loading the contact or logging is swallowed. Execution
					// continues with whatever RedirectURL holds at that point.
					try
					{
						this.Contact.Load(ContactID);
						Language = this.Contact.LanguageID;

						string admin = this.Utility.GetQueryString("admin", string.Empty);

						// An explicit admin value of "1" or "0" skips both placeholder filling and
						// click logging. Such requests redirect to the stored target with its
						// placeholders intact.
						if (admin == "1" || admin == "0")
						{
							//do nothing
						}
						else
						{
							string code = this.Utility.GetQueryString("co", "");
							// [Code] and [ContactID] are filled only when "co" equals the
							// contact's stored code. Otherwise both placeholders stay in the URL,
							// while [DeliveryID] is always filled.
							if (!string.IsNullOrEmpty(code) && Contact.Code.Equals(code))
							{
								RedirectURL = RedirectURL.Replace("[Code]", code).Replace("[ContactID]", ContactID);
							}

							RedirectURL = RedirectURL.Replace("[DeliveryID]", NewsletterDeliveryID);

							// Targets containing "nlpro.aspx" or "cs.aspx", in any case, are not
							// logged here, and neither is any postback.
							if (RedirectURL.IndexOf("nlpro.aspx", StringComparison.CurrentCultureIgnoreCase) < 0
								&& RedirectURL.IndexOf("cs.aspx", StringComparison.CurrentCultureIgnoreCase) < 0)
								if (!Page.IsPostBack)
									Utility.SaveDeliveryClick(NewsletterDeliveryID, ObjectID, ContactID, "12", RedirectURL
															  , shortURLID, Request.UserAgent, Request.UserHostAddress
															  , Request.Browser.MobileDeviceModel
															  , Request.Browser.MobileDeviceManufacturer
															  , Request.Browser.Crawler);
						}
					}
					catch
					{
					}
				}

				// Runs whether or not a contact was loaded. An empty Language is passed to
				// GetActiveLanguage as it is.
				this.CULabelling.LanguageCode = Convert.ToInt32(this.CULanguage.GetActiveLanguage(Language));
				this.CULabelling.LoadByName("click_target");

				this.IntroH2.InnerHtml = this.CULabelling.Fields["IntroLabel"].Value;
			}

			this.ForwardHyperLink.Text = RedirectURL;
			this.ForwardHyperLink.NavigateUrl = RedirectURL;

			// The link is set first, so an empty target still renders the page with an empty link.
			// Any non-empty target ends the response through Response.Redirect.
			if (RedirectURL != string.Empty)
			{
				Response.Redirect(RedirectURL);
			}

        }

		#endregion
    }
}
