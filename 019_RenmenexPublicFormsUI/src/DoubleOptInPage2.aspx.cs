/*
 * Confirms a double opt-in for a contact named in the query string and shows the result. Page_Load
 * checks the URL and resolves the contact from "ci" and "co". It then loads that contact and uses
 * the contact's language to load the "nl_registration_A_{fi}" labelling set for the page chrome:
 * title, footer, favicons and logo. After that it reloads CULabelling with "nl_doi_{fi}" for the
 * body texts. An expiry read from that second set goes, with the form and contact IDs, to
 * CheckObjCategoriesTopics. Only if that check passes is the contact saved with a new status, its
 * topics and category updated and the welcome newsletter sent; isvalidRegistration then picks the
 * OK or NOK text.
 */
using System;
using Renmenex.Contact;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
    /// <summary>
    /// Page for the PublicForms double opt-in feature
    /// </summary>
	public partial class DoubleOptInPage2 : System.Web.UI.Page
	{
        /// <summary>
        /// Holds two labelling sets in turn: every field read from the "Label" section onward comes
        /// from the "nl_doi_" set, not the registration set.
        /// </summary>
        protected Field CULabelling;
        protected Language CULanguage;
		protected Contact.Contact Contact;
		protected CategoriesTopics CategoriesTopics;
		protected string ContactID;
        /// <summary>
        /// Culture name derived from the contact's language code; public so the markup can read it.
        /// </summary>
        public string CurrentLanguage = string.Empty;
        /// <summary>
        /// Filled only on a valid confirmation whose labelling set has a profile link text;
        /// otherwise it stays empty.
        /// </summary>
        public string ProfileLinkText = "";
        Utility Utility = new Utility();
        UtilityCheck UtilityCheck = new UtilityCheck();

        /// <summary>
        /// Becomes true only after the contact has been saved and its topics and category updated;
        /// it decides which text is shown.
        /// </summary>
        protected bool isvalidRegistration = false;

		protected void Page_Load(object sender, EventArgs e)
		{
          
            Contact = new Contact.Contact();
            CULanguage = new Language();
            CULabelling = new Field();

            UtilityCheck.CheckURL();
			// Resolves the contact ID from "ci" (default "0") and "co" (default empty);
			// Contact.Load uses the value this returns, not the raw "ci".
			ContactID = UtilityCheck.CheckDOIContactPermission(
				Utility.GetQueryString("ci", "0"),
				Utility.GetQueryString("co", "")
			);
			Contact.Load(ContactID);

			// The labelling language follows the contact's stored LanguageID, so the page appears
			// in the subscriber's language.
			CULabelling.LanguageCode = Convert.ToInt32(Contact.LanguageID);
            CurrentLanguage = Utility.GetLanguageCulture(CULabelling.LanguageCode);
			// "fi" defaults to "1" and is appended to both labelling set names; it is later
			// converted with Convert.ToInt32, so a non-numeric value throws FormatException there.
			string fi = Utility.GetQueryString("fi", "1");
            CULabelling.LoadByName("nl_registration_A_" + fi);
			Page.Title = CULabelling.Fields["TitleLabel"].Value;
			//  footer
			FooterLabel.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
			// Footer navigation HTML is built from the "LinkList" object set of the registration
			// labels.
			FooterLinks.InnerHtml = Utility.BuildFooterNavLink(CULabelling.ObjectSets["LinkList"]);
			FormStyle.Href = CULabelling.Fields["FormStyle"].Value;
            // Each favicon container adds one <link rel="icon"> tag with its icon and size; +=
            // keeps any text the literal already holds.
            foreach (Container obj in CULabelling.ObjectSets["FaviconList"].Containers)
            {
                Favicon.Text +=
                    string.Format(
                        "<link rel=\"icon\" href=\"{0}\" sizes=\"{1}\" />",
                        obj.Fields["Icon"].Value,
                        obj.Fields["Size"].Value
                    );
            }

            // The logo anchor is filled only when a logo image is configured; otherwise the whole
            // logo element is hidden.
            if (CULabelling.Fields["Logo"].Value != string.Empty)
            {
                LogoUrl.HRef = CULabelling.Links["LogoURL"].Url;
                LogoUrl.Target = CULabelling.Links["LogoURL"].Properties["Target"].Value;
                LogoUrl.InnerHtml = string.Format(
                     "<img src=\"{0}\" alt=\"{1}\" />",
                    CULabelling.Fields["Logo"].Value,
                    CULabelling.Links["LogoURL"].Properties["Description"].Value
                );
            }
            else
            {
                LogoLabel.Visible = false;
            }

			//==================================================
			//  Label
			//==================================================
            CULabelling.LoadByName("nl_doi_" + fi);
			TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
			IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
			// Hides the subheading when the intro label is empty.
			IntroH2.Visible = (IntroH2.InnerHtml == "") ? false : true;

            // Expiry passed to the opt-in check; it stays 0 when the "ExpiredDay" value is empty.
            int isExpiredDay = 0;
            if (CULabelling.Fields["ExpiredDay"].Properties["Value"].Value != "")
            {
                // A value with a unit suffix such as "10d" or "2w" goes through StringToTotalDays.
                // A plain number such as "14" is parsed directly to 14. The pattern is unanchored,
                // so any digit run followed by d, w or m anywhere selects the first branch.
                if (System.Text.RegularExpressions.Regex.IsMatch(CULabelling.Fields["ExpiredDay"].Properties["Value"].Value, @"\d+[dwm]"))
                {
                    isExpiredDay = UtilityCheck.StringToTotalDays(CULabelling.Fields["ExpiredDay"].Properties["Value"].Value);
                }
                else
                {
                    isExpiredDay = Convert.ToInt32(CULabelling.Fields["ExpiredDay"].Properties["Value"].Value);
                }
            }


			//==================================================
			//  Welcome Newsletter
			//==================================================
            if (UtilityCheck.CheckObjCategoriesTopics(Convert.ToInt32(fi), Convert.ToInt32(Contact.ContactID), isExpiredDay))
            {
                // Runs only when CheckObjCategoriesTopics accepts this form ID, contact ID and
                // expiry; the new status is saved before topics and category are touched.
                Contact.ContactStatus = "3";
                Contact.Save();

                // Marks the contact's topics as checked now that it is active; ChangeCategory
                // follows on the same contact object.
                PublicForms.UI.Utility.CheckedTopicWhenActiveUser(ContactID);
                Contact.ChangeCategory();

                isvalidRegistration = true;
            }


			// Picks the OK or NOK text from the "nl_doi_" set according to the outcome of the
			// opt-in check.
			if (isvalidRegistration)
			{
				TextP.InnerHtml = CULabelling.Fields["OKTextLabel"].Value;

				if (CULabelling.Fields["profilelinktext"].Value != "")
				{
					lnkProfile.Visible = true;
					ProfileLinkText = CULabelling.Fields["profilelinktext"].Value;
					// The profile link reuses the incoming co, ci and fi values as they are; here
					// a missing parameter becomes empty rather than "0" or "1".
					string linkParams = string.Format(
						"?co={0}&ci={1}&fi={2}",
						Utility.GetQueryString("co", ""),
						Utility.GetQueryString("ci", ""),
						Utility.GetQueryString("fi", "")
                    );
					// TrimEnd('/') stops a root application path from giving a double slash: "/"
					// becomes "" and the link is "/nlpro.aspx?co=…&ci=…&fi=…".
					lnkProfile.HRef = string.Format("{0}/{1}{2}", Context.Request.ApplicationPath.TrimEnd('/'), "nlpro.aspx", linkParams);
				}

				// int.Parse on the contact ID, form ID and language ID throws if any of them is
				// not numeric; "E" is passed through unchanged.
				Renmenex.ContentUpdate.UtilCommon.CheckAndSendWelcomeNewsletter(int.Parse(Contact.ContactID), int.Parse(fi), int.Parse(Contact.LanguageID), "E");
			}
			else
			{
				TextP.InnerHtml = CULabelling.Fields["NOKTextLabel"].Value;
			}
		}

	}
}
