/*
 * Renders a public content page whose texts come from two labelling records. The language comes
 * from the "ln" query value and a form number from "fi". One Field object first loads the
 * "nl_common_A_" record, which supplies the page title, footer, stylesheet, favicons and logo. The
 * same object then loads the "nl_discharge_E_" record, which supplies the heading, intro and body
 * text. Because the second load reuses the object, every common value has to be read before it.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.ContentUpdate;
using System.Xml.XPath;

namespace Renmenex.PublicForms.UI
{
	/// <summary>
	/// Newsletter discharge confirmation page
	/// </summary>
	public class PublicFormPage : System.Web.UI.Page
	{
		protected Field CULabelling;
		protected Language CULanguage;
		protected HtmlHead head;
		protected HtmlLink FormStyle;
		protected Literal Favicon;
		protected HtmlGenericControl LogoLabel;
		protected HtmlAnchor LogoUrl;
		protected HtmlForm form1;
		protected HtmlGenericControl TitleH1;
		protected HtmlGenericControl IntroH2;
		protected HtmlGenericControl TextLabel;
		protected HtmlGenericControl FooterDiv;
		protected HtmlGenericControl FooterLabel;
		protected HtmlGenericControl FooterLinks;

		private Utility Utility = new Utility();
		public string CurrentLanguage = string.Empty;

		protected void Page_Load(object sender, EventArgs e)
		{
			this.CULanguage = new Language();
			this.CULabelling = new Field();
			
			// The language is set on the shared Field ahead of both LoadByName calls below.
			this.CULabelling.LanguageCode = Convert.ToInt32(this.CULanguage.GetActiveLanguage(this.Utility.GetQueryString("ln", "")));
			
			// Falls back to "1" when "fi" is absent, so the record names become "nl_common_A_1"
			// and "nl_discharge_E_1".
			string formIDLanguageCULabel = this.Utility.GetQueryString("fi", "1");

			CurrentLanguage = Utility.GetLanguageCulture(this.CULabelling.LanguageCode);

			this.CULabelling.LoadByName("nl_common_A_" + formIDLanguageCULabel);

			this.Page.Title = this.CULabelling.Fields["TitleLabel"].Value;
			this.FooterLabel.InnerHtml = this.CULabelling.Fields["FooterLabel"].Value;
			this.FooterLinks.InnerHtml = Utility.BuildFooterNavLink(this.CULabelling.ObjectSets["LinkList"]);
			this.FormStyle.Href = this.CULabelling.Fields["FormStyle"].Value;

			// Each container in the favicon set appends one link tag to the literal. With no
			// containers, nothing is added.
			foreach (Container favicon in this.CULabelling.ObjectSets["FaviconList"].Containers)
			{
				this.Favicon.Text += string.Format("<link rel=\"icon\" href=\"{0}\" sizes=\"{1}\" />",
					favicon.Fields["Icon"].Value, favicon.Fields["Size"].Value);
			}

			// An empty Logo value hides the whole logo element. Otherwise the anchor takes its
			// URL, target and image alt text from the LogoURL link.
			if (this.CULabelling.Fields["Logo"].Value != string.Empty)
			{
				this.LogoUrl.HRef = this.CULabelling.Links["LogoURL"].Url;
				this.LogoUrl.Target = this.CULabelling.Links["LogoURL"].Properties["Target"].Value;
				this.LogoUrl.InnerHtml = string.Format("<img src=\"{0}\" alt=\"{1}\" />",
					this.CULabelling.Fields["Logo"].Value, this.CULabelling.Links["LogoURL"].Properties["Description"].Value);
			}
			else
			{
				this.LogoLabel.Visible = false;
			}

			// From here on, Fields holds the discharge record. The TitleLabel read below therefore
			// comes from this record and not from the one used for the page title.
			this.CULabelling.LoadByName("nl_discharge_E_" + formIDLanguageCULabel);

			this.TitleH1.InnerHtml = this.CULabelling.Fields["TitleLabel"].Value;
			this.IntroH2.InnerHtml = this.CULabelling.Fields["IntroLabel"].Value;
			this.TextLabel.InnerHtml = this.CULabelling.Fields["TextLabel"].Value; 
		}
	}
}
