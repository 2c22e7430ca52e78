/*
 * Serves the registration page in a variant that adds an IP restriction and settings driven by the
 * advisor container. Page_Load does the URL check, resolves the language and form id, runs the
 * active check and applies the container A labelling, then loads the advisor containers for
 * CustomerID and for FormID. If either one marks the form as IP-restricted and the caller's
 * address is not allowed, the form is hidden, a message is shown and processing stops. Otherwise
 * 'p' selects the thanks control or the registration control; the registration control gets email
 * search turned on and its auto-scroll setting from the advisor container.
 */
#region references

using System;
using System.Web;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.Utility;

#endregion

namespace Renmenex.PublicForms.UI
{
    public class nlregInternal : System.Web.UI.Page
    {
        #region declarations

        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected HtmlHead head;
        protected HtmlLink FormStyle;
        protected Literal IpRestricted;
        protected HtmlForm form1;
        protected HtmlGenericControl TitleH1;
        protected HtmlGenericControl IntroH2;
        protected NLRegistration NLRegistration1;
        protected NLThanks NLThanks1;
        protected HtmlGenericControl FooterDiv;

        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        public string CurrentLanguage = string.Empty;

        #endregion

        // Control events
        protected void Page_Load(object sender, EventArgs e)
        {
            CULanguage = new Language();
            CULabelling = new Field();

            this.UtilityCheck.CheckURL();

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Utility.GetQueryString("ln", "")));
            CurrentLanguage = Utility.GetLanguageCulture(CULabelling.LanguageCode);
            
            int FormID = Convert.ToInt32(this.Utility.GetQueryString("fo", "1"));
            // 'fo' is preferred; a missing or empty 'fo' falls back to 'fi', and both default to
            // '1'.
            if (string.IsNullOrEmpty(Request.QueryString["fo"]))
            {
                FormID = Convert.ToInt32(this.Utility.GetQueryString("fi", "1"));
            }

            if (!UtilityCheck.CheckFormActive(FormID))
            {
                Response.Redirect("er.aspx");
            }
            string CustomerID = Utility.GetQueryString("la", FormID.ToString());
            
            //Load Labelling
            this.CULabelling.LoadByName("nl_registration_A_" + CustomerID);

            //Page Title
            this.Page.Title = CULabelling.Fields["TitleLabel"].Value;
            this.FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;

            //CSS-File
            this.FormStyle.Href = CULabelling.Fields["FormStyle"].Value;

            Container AdvisorContainer = new Container();
            AdvisorContainer.LoadByName("customeradvisor_k_" + CustomerID);
            // Both advisor containers get the page's language code after loading and before any of
            // their fields are read.
            AdvisorContainer.LanguageCode = CULabelling.LanguageCode;

            Container FormAdvisorContainer = new Container();
            FormAdvisorContainer.LoadByName("customeradvisor_k_" + FormID.ToString());
            FormAdvisorContainer.LanguageCode = CULabelling.LanguageCode;

            // The restriction applies when advisor_iprestricted equals its own 'Options' property
            // in either the CustomerID container or the FormID container.
            if (AdvisorContainer.Fields["advisor_iprestricted"].Value.Equals(AdvisorContainer.Fields["advisor_iprestricted"].Properties["Options"].Value)
                || FormAdvisorContainer.Fields["advisor_iprestricted"].Value.Equals(FormAdvisorContainer.Fields["advisor_iprestricted"].Properties["Options"].Value))
            {
                string ip = HttpContext.Current.Request.UserHostAddress;
                // Requests from the IPv6 loopback address '::1' skip the allow-list check.
                if (ip != "::1")
                {
                    // The allow-list lookup uses FormID, even when the restriction came from the
                    // CustomerID container.
                    bool ActivAccess = this.UtilityCheck.CheckAllowedIpAddress(FormID, ip);
                    if (!ActivAccess)
                    {
                        form1.Visible = false;
                        IpRestricted.Visible = true;
                        IpRestricted.Text = AdvisorContainer.Fields["advisor_iprestrictedalternativetext"].Value;
                        // Returning here leaves the title, intro and controls unset; only the
                        // alternative text from the CustomerID container is shown.
                        return;
                    }
                }
            }

            bool ShowThanks = false;
            string CurrentPage = this.Utility.GetQueryString("p", "1");
            int CurrentPageID = 0;
            if (int.TryParse(CurrentPage, out CurrentPageID)){
                if (CurrentPageID == 2){
                    ShowThanks = true;
                }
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

                this.CULabelling.LoadByName("nl_registration_D_" + CustomerID);
                NLThanks1.ContainerName = "nl_registration_D_" + CustomerID;
                NLThanks1.FormLang = CULabelling.LanguageCode;
        
                // Init Labelling Texts
                TitleH1.InnerHtml = this.CULabelling.Fields["TitleLabel"].Value;
                IntroH2.InnerHtml = this.CULabelling.Fields["IntroLabel"].Value;

            }
            else
            {
                // Init Labelling Texts
                TitleH1.InnerHtml = AdvisorContainer.Fields["advisor_formtitle"].Value;

                this.NLRegistration1.Visible = true;

                this.CULabelling.LoadByName("nl_registration_B_" + CustomerID);
                

                NLRegistration1.FormLabel = CustomerID;
                NLRegistration1.FormID = FormID;
                NLRegistration1.FormLang = CULabelling.LanguageCode;
                NLRegistration1.EnableEmailSearch = true;
                // Auto-scroll is off only when advisor_autoscrollinactivation is exactly '1'; any
                // other value, including empty, turns it on.
                NLRegistration1.EnableAutoScroll = AdvisorContainer.Fields["advisor_autoscrollinactivation"].Value != "1" ? true : false;
            }
            IntroH2.Visible = (IntroH2.InnerHtml == "" ? false : true);
        }        
    }
}
