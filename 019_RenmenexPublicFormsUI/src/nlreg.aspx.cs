/*
 * Renders the public newsletter registration page for one form and shows either the registration
 * control or the thank-you control. Page_Load checks the URL, resolves the language and form id
 * from the query, and redirects inactive forms to er.aspx. It then loads the 'nl_registration_A_'
 * container for the title, footer, stylesheet, favicons and logo. The 'p' parameter picks a second
 * container, D for thanks or B for registration, which is handed to the visible control and also
 * supplies the H1 and intro text.
 */
#region references

using System;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.MessageHandler;
using Renmenex.SessionState;
using Renmenex.Utility;

#endregion

namespace Renmenex.PublicForms.UI
{
    public class nlreg : System.Web.UI.Page
    {
        #region declarations

        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected HtmlHead head;
        protected HtmlLink FormStyle;
        protected Literal Favicon;
        protected HtmlGenericControl LogoLabel;
        protected HtmlAnchor LogoUrl;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleH1;
        protected HtmlGenericControl IntroH2;
        protected NLRegistration NLRegistration1;
        protected NLThanks NLThanks1;
        protected HtmlGenericControl FooterDiv;
        protected HtmlGenericControl FooterLabel;
        protected HtmlGenericControl FooterLinks;

        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        /// <summary>
        /// Set on every load from the culture string of the active language code.
        /// </summary>
        public string CurrentLanguage = string.Empty;

        #endregion

        // Control events
        protected void Page_Load(object sender, System.EventArgs e)
        {
            CULanguage = new Language();
            CULabelling = new Field();

            this.UtilityCheck.CheckURL();

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetQueryString("ln", "")));
            CurrentLanguage = Utility.GetLanguageCulture(CULabelling.LanguageCode);
            
            // 'fo' is used when present and non-empty; otherwise 'fi' is used. Both default to
            // '1', and Convert.ToInt32 throws on a non-numeric value.
            int FormID = Convert.ToInt32(this.Utility.GetQueryString("fo", "1"));
            
            if (string.IsNullOrEmpty(Request.QueryString["fo"]))
            {
                FormID = Convert.ToInt32(this.Utility.GetQueryString("fi", "1"));
            }

            if (!UtilityCheck.CheckFormActive(FormID))
            {
                Response.Redirect("er.aspx");
            }
            // CustomerID comes from 'la', or else from the form id, and names every labelling
            // container below. FormID still drives the active check and the registration control.
            string CustomerID = this.Utility.GetQueryString("la", FormID.ToString());

            //Load Labelling
            this.CULabelling.LoadByName("nl_registration_A_" + CustomerID);

            //Page Title
            this.Page.Title = CULabelling.Fields["TitleLabel"].Value;
            this.FooterLabel.InnerHtml = CULabelling.Fields["FooterLabel"].Value;
            this.FooterLinks.InnerHtml = PublicForms.UI.Utility.BuildFooterNavLink(CULabelling.ObjectSets["LinkList"]);

            //CSS-File
            this.FormStyle.Href = CULabelling.Fields["FormStyle"].Value;
            // Adds one icon link for each container in FaviconList, appended to whatever the
            // literal already holds.
            foreach (Container link in CULabelling.ObjectSets["FaviconList"].Containers)
            {
                this.Favicon.Text += string.Format("<link rel=\"icon\" href=\"{0}\" sizes=\"{1}\" />", link.Fields["Icon"].Value, link.Fields["Size"].Value);
            }
            
            // Without a Logo value the whole logo wrapper is hidden and LogoURL is not read.
            if (CULabelling.Fields["Logo"].Value != string.Empty)
            {
                this.LogoUrl.HRef = CULabelling.Links["LogoURL"].Url;
                this.LogoUrl.Target = CULabelling.Links["LogoURL"].Properties["Target"].Value;
                this.LogoUrl.InnerHtml = string.Format("<img src=\"{0}\" alt=\"{1}\" />", CULabelling.Fields["Logo"].Value, CULabelling.Links["LogoURL"].Properties["Description"].Value);
            }
            else
            {
                this.LogoLabel.Visible = false;
            }
            
            bool ShowThanks = false;
            string CurrentPage = Utility.GetQueryString("p", "1");
            int CurrentPageID = 0;
            // Example: 'p=2' shows the thanks page and 'p=12' parses to 12 and shows the form. A
            // non-numeric 'p=2b' contains '2' and also shows thanks.
            if(int.TryParse(CurrentPage, out CurrentPageID)){
                if (CurrentPageID == 2) ShowThanks = true;
            }
            else
            {
                if (CurrentPage.Contains("2"))
                {
                    // nur wenn p=2 bedeutet, dass die 
                    // SpeicherSeite angezeigt werden soll
                    ShowThanks = true;
                }
            }
            if (ShowThanks)
            {
                NLThanks1.Visible = true;

                // From here CULabelling holds container D, so the H1 and intro set below come from
                // it and not from A.
                this.CULabelling.LoadByName("nl_registration_D_" + CustomerID);
                NLThanks1.ContainerName = "nl_registration_D_" + CustomerID;
                NLThanks1.FormLang = CULabelling.LanguageCode;
            }
            else
            {
                this.NLRegistration1.Visible = true;

                this.CULabelling.LoadByName("nl_registration_B_" + CustomerID);

                NLRegistration1.FormLabel = CustomerID;
                NLRegistration1.FormID = FormID;
                NLRegistration1.FormLang = CULabelling.LanguageCode;
            }

            
            // Init Labelling Texts
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            IntroH2.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
            // The intro heading is hidden when the loaded container has no intro text.
            IntroH2.Visible = (IntroH2.InnerHtml == "" ? false : true);
        }        
    }
}
