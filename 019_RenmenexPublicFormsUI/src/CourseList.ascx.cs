/*
 * Shows the contact's visited courses as a list of links and records a click for the delivery.
 * Page_Load loads the contact from the p query value, applies the course_list_B intro text and
 * builds the list in ListPastCourses. When the delivery ID is not "0", it logs a click on first
 * load only.
 */
namespace Renmenex.PublicForms.UI 
{
    using System;
    using System.Data;
    using System.Web;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    
    using Renmenex.ContentUpdate;
    using Contact = Renmenex.Contact.Contact;
    using Renmenex.PublicForms.UI;
    using System.Data.SqlClient;
    using System.Data.OleDb;
    using System.Web.Security;
    using System.Security.Principal;
    using System.Web.UI;

    public class CourseList : System.Web.UI.UserControl
    {
        private Query  Query = new Query();
        private Renmenex.PublicForms.UI.Address Address = new Renmenex.PublicForms.UI.Address();
        private Renmenex.PublicForms.UI.Utility Utility = new Renmenex.PublicForms.UI.Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

        protected Renmenex.ContentUpdate.Language    CULanguage;
        protected Renmenex.ContentUpdate.Field       CULabelling;
        protected Renmenex.Contact.Contact           Contact;

        protected string    Language;

        protected Renmenex.ContentUpdate.Obj CUObj;

        protected HtmlGenericControl    IntroLabel;
        protected Literal               LinkLiteral;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            this.Contact        = new Renmenex.Contact.Contact();

            CULanguage      = new Renmenex.ContentUpdate.Language();
            CULabelling     = new Renmenex.ContentUpdate.Field();

            // CourseID and NLDeliveryID are read from Query after this call. Unlike CourseForward,
            // a delivery ID of "0" causes no redirect here; it only skips the click.
            this.Contact.Load(this.Query.CourseSettingsQuery(this.Utility.GetQueryString("p", "")));

            // Labelling
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(this.Contact.LanguageID));
            CULabelling.LoadByName("course_list_B");
            IntroLabel.InnerHtml        = CULabelling.Fields["IntroLabel"].Value;

            ListPastCourses();

            // Klickcounter
            if ( this.Query.NLDeliveryID != "0" )
            {
                CULabelling.LoadByName("course_common_B");
                if (!this.Page.IsPostBack)  this.Utility.SaveDeliveryClick(this.Query.NLDeliveryID, "-17", this.Contact.ContactID, "107", CULabelling.Fields["CourseList"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));
            }
        }

        /// <summary>
        /// Walks the children of the second entry returned by GetParentObjects for the current
        /// course. It keeps those whose Relations[1] status converts to 3 and whose class is
        /// Course. Each match adds an li link built from its PublicURL and caption; with no
        /// matches, the literal gets an empty &lt;ul&gt;&lt;/ul&gt;.
        /// </summary>
        private void ListPastCourses()
        {
            string ListElements = "";
            CUObj = new Renmenex.ContentUpdate.Obj(Convert.ToInt32(this.Query.CourseID));
            foreach (Renmenex.ContentUpdate.Obj obj in CUObj.GetParentObjects()[1].Objects)
            {
                if (Convert.ToInt32(obj.Relations[1].Status) == 3 && obj.ClassId == (int)CUClass.Course)  // Besuchter Kurs
                {
                    ListElements = ListElements + @"<li><a href=""" + obj.Properties["PublicURL"].Value + @""" target=""_blank"" >" + obj.Caption + "</a></li>";   
                }
            }

            LinkLiteral.Text = "<ul>" + ListElements + "</ul>";
        }

        
    }
}
