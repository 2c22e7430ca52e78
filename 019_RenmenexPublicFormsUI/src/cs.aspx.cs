/*
 * Shows one course-settings control for the contact that Query resolves from the "p" parameter, in
 * that contact's language. Query.Part chooses the control and its labelling set. The absence and
 * list views also need their set's "visible" field to equal "1", and the forward view needs a
 * delivery ID other than "0". Whenever the chosen view is not shown, the address control and its
 * labelling take its place, so one control and an intro are always set.
 */
namespace Renmenex.PublicForms.UI
{
    using System;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    public class CourseSettingsPage : System.Web.UI.Page
    {
        protected Renmenex.ContentUpdate.Field CULabelling;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.Contact.Contact Contact;
        protected System.Web.UI.UserControl CourseProperties1;
        protected System.Web.UI.UserControl CourseAddress1;
        protected System.Web.UI.UserControl CourseAbsence1;
        protected System.Web.UI.UserControl CourseForward1;
        protected System.Web.UI.UserControl CourseList1;
        protected System.Web.UI.HtmlControls.HtmlHead head;
        protected System.Web.UI.HtmlControls.HtmlForm form1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl TitleH1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl IntroH2;
        protected CourseUserInfo CourseUserInfo1;
        protected System.Web.UI.HtmlControls.HtmlGenericControl FooterDiv;

        protected string ContactID = "0";

        private Query Query = new Query();
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();
        
        protected void Page_Load(object sender, EventArgs e)
        {
            Contact = new Renmenex.Contact.Contact();
            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new Renmenex.ContentUpdate.Field();


            UtilityCheck.CheckURL();
            // Query.Part, Query.NLDeliveryID and Query.CourseCaption are read only after this
            // call.
            ContactID = Query.CourseSettingsQuery(Request.QueryString["p"]);
            Contact.Load(ContactID);
            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID) ); 

            CULabelling.LoadByName("course_common_A");
            this.Page.Title = CULabelling.Fields["TitleLabel"].Value;
            TitleH1.InnerHtml = CULabelling.Fields["TitleLabel"].Value;
            FooterDiv.InnerHtml = CULabelling.Fields["FooterLabel"].Value;


            // Set only by a branch that actually shows its control. It drives the fallback below.
            bool visible = false;

            switch(Query.Part)
            {
                case "2":
                    {
                        CULabelling.LoadByName("course_absence_A");
                        // The check reads the newly loaded absence set. A value other than "1"
                        // leaves the control hidden, and the fallback load then replaces these
                        // fields.
                        if(CULabelling.Fields["visible"].Value == "1")
                        {
                            CourseAbsence1.Visible = true;
                            visible = true;
                        }
                        break; 
                    }
                case "3":
                    {
                        CourseProperties1.Visible = true;
                        visible = true;
                        CULabelling.LoadByName("course_properties_A");
                        break;
                    }
                case "4":
                        {
                            CULabelling.LoadByName("course_list_A");
                            if (CULabelling.Fields["visible"].Value == "1")
                            {
                                CourseList1.Visible = true;
                                visible = true;
                            }
                            break;
                        }
                case "5":
                        {
                            // On failure no labelling set is loaded, so until the fallback
                            // CULabelling still holds course_common_A.
                            if (Query.NLDeliveryID != "0")
                            {
                                CourseForward1.Visible = true;
                                visible = true;
                                CULabelling.LoadByName("course_forward_A");
                            }
                            break;
                        }
                default:
                    {
                        CourseAddress1.Visible = true;
                        visible = true;
                        CULabelling.LoadByName("course_address_A");
                        break;
                    }                
           }
            
            // default if an visiblity test failes
            if (!visible)
            {
                CourseAddress1.Visible = true;
                CULabelling.LoadByName("course_address_A");
            }
            
            // IntroLabel comes from whichever set was loaded last, either the part's own set or
            // course_address_A.
            this.IntroH2.InnerHtml = "<span>" + Query.CourseCaption + "</span><br/>" + CULabelling.Fields["IntroLabel"].Value;
        }
    }
}
