/*
 * Shows the course registration form or its thank-you view, chosen by the part that Query reads
 * from the "p" parameter. The common title and footer come from one labelling set. The intro comes
 * from a second set loaded per part, prefixed by the course caption.
 */
namespace Renmenex.PublicForms.UI
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    public class CourseRegistrationPage : System.Web.UI.Page
    {
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected System.Web.UI.UserControl CourseRegistration1;
        protected System.Web.UI.UserControl CourseThanks1;
        protected System.Web.UI.HtmlControls.HtmlHead head;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;

        protected string ContactID = "0";
        protected string Language;
        protected string RedirectURL;

        private Query Query = new Query();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected void Page_Load(object sender, EventArgs e)
        {          
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new Renmenex.ContentUpdate.Field();

            UtilityCheck.CheckURL();
            // CourseRegistrationQuery returns the language code used below, and Query.Part and
            // Query.CourseCaption are read only after this call. Convert.ToInt32 throws if the
            // returned text is not numeric.
            Language = Query.CourseRegistrationQuery(Request.QueryString["p"]);
            CULabelling.LanguageCode = Convert.ToInt32(Language);

            CULabelling.LoadByName("course_registration_A");
            this.Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerText = CULabelling.Fields["TitleLabel"].Value;
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;

            // Only "2" selects the thank-you view; any other value, null included, shows the form.
            // The second LoadByName replaces the fields, so IntroLabel below comes from set B or
            // C.
            switch(Query.Part)
            {
                case "2":
                    {
                        CourseThanks1.Visible = true; 
                        CULabelling.LoadByName("course_registration_C");
                        break;
                    }
                default:
                    {
                        CourseRegistration1.Visible = true;
                        CULabelling.LoadByName("course_registration_B");
                        break;
                    }
            }

            this.IntroH2.InnerHtml = "<span>" + Query.CourseCaption + "</span><br/>" + CULabelling.Fields["IntroLabel"].Value;
        }
    }
}
