/*
 * Shows the thank-you step after a course registration and can send the visitor elsewhere. On load
 * it takes the active language from the registration named by the "p" query value. It then loads
 * the "course_registration_C" texts in that language and redirects when their RedirectURL field is
 * not empty.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

using Renmenex.ContentUpdate;
using Renmenex.SessionState;
using Renmenex.Contact;
using Renmenex.MessageHandler;
using Renmenex.Utility;
using Renmenex.Labelling;

namespace Renmenex.PublicForms.UI
{
    public class CourseThanks : UserControl
    {
        private Query Query = new Query();
        private Address Address = new Address();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        // Point members ContentUpdate
        protected ContentUpdate.Language CULanguage;
        protected ContentUpdate.Field CULabelling;

        protected string Language;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            // Point members ContentUpdate
            CULanguage = new ContentUpdate.Language();            
            CULabelling = new ContentUpdate.Field();

            Language = CULanguage.GetActiveLanguage(Query.CourseRegistrationQuery(Utility.GetQueryString("p", "")));
            // Convert.ToInt32 throws a FormatException if the language value is not numeric, so
            // the page fails before any texts load.
            CULabelling.LanguageCode = Convert.ToInt32(Language);
            CULabelling.LoadByName("course_registration_C");

            // An empty RedirectURL lets the page render normally, while any other value ends the
            // response with a redirect.
            if (CULabelling.Fields["RedirectURL"].Value != "")
            {
                Response.Redirect(CULabelling.Fields["RedirectURL"].Value);
            }
        }
    }
}
