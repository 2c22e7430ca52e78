/*
 * Lets a contact change the interval and hour stored for a course, or store status 9 for it after
 * a confirmation step. Page_Load loads the contact and course, resolves the course-contact record
 * and applies labels. On first load only, it fills both drop-downs from the stored values.
 * SaveButton stores status 3 with the chosen values. DeleteButton opens a confirmation panel whose
 * OK button stores status 9 and redirects to ThanksURL, while its other button restores the form.
 */
namespace Renmenex.PublicForms.UI {
    using System;
    using System.Data;
    using System.Web;
    using System.Web.UI.WebControls;
    using System.Web.UI.HtmlControls;
    
    using Contact = Renmenex.Contact.Contact;
    using Renmenex.PublicForms.UI;
    using System.Data.SqlClient;
    using System.Data.OleDb;
    using System.Web.Security;
    using System.Security.Principal;
    using System.Web.UI;
    using Renmenex.Contact;
    using Renmenex.ContentUpdate;
    
    public class CourseProperties : System.Web.UI.UserControl
    {

        private Query Query = new Query();
        private Renmenex.PublicForms.UI.Utility Utility = new Renmenex.PublicForms.UI.Utility();

        protected Renmenex.Contact.Contact        Contact;
        protected Renmenex.Contact.Course         Course;
        protected Renmenex.ContentUpdate.Language CULanguage;
        protected Renmenex.ContentUpdate.Field    CULabelling;


        protected string    Language;
        protected string    ThanksURL;

        protected HtmlGenericControl    IntroLabel;
        protected HtmlGenericControl    MessageInfo;
        protected HtmlGenericControl    MessageLabel;
        protected HtmlGenericControl    IntervalUL;
        protected Label                 IntervalLabel;
        protected DropDownList          IntervalDropDown;
        protected HtmlGenericControl    HourLi;
        protected Label                 HourLabel;
        protected DropDownList          HourDropDown;
        protected Button                SaveButton;
        protected Button                DeleteButton;
        protected Panel                 DischargePanel;
        protected HtmlGenericControl    DischargeTitleLabel;
        protected HtmlGenericControl    DischargeQuestionLabel;
        protected Button                DischargeOKButton;
        protected Button                DischargeNOKButton;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            this.Course     = new Renmenex.Contact.Course();
            this.Contact    = new Renmenex.Contact.Contact();

            CULanguage      = new Renmenex.ContentUpdate.Language();
            CULabelling     = new Renmenex.ContentUpdate.Field();

            this.Contact.Load(this.Query.CourseSettingsQuery(this.Utility.GetQueryString("p", "")));

            Course.CourseID = Convert.ToInt32(this.Query.CourseID);
            // searchCourse runs before the visibility lines below, which read IntervalVisible and
            // HourVisible from Course.
            Course.searchCourse();

            MessageInfo.Visible = false;
            // Both are reset on every request. Click handlers run after Page_Load, so the panel
            // shows only in the response to a Delete click.
            DischargePanel.Visible  = false;

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(this.Contact.LanguageID));
            // The language code is kept as a string and parsed back in FillContent to build the
            // interval and hour lists.
            Language = Convert.ToString(CULabelling.LanguageCode);
            this.Labelling();

            IntervalUL.Visible      = Course.IntervalVisible;           
            HourLi.Visible          = Course.HourVisible;
            SaveButton.Visible      = Course.IntervalVisible;

            // The ID returned by checkCourseContact for this course and contact is set before
            // searchCourseContact. FillContent later selects that record's IntervalContact and
            // HourContact values.
            Course.CourseContactID  = Convert.ToInt32(Course.checkCourseContact(Convert.ToInt32(this.Query.CourseID), Convert.ToInt32(this.Contact.ContactID)));
            Course.searchCourseContact();

            // Filled only on first load, so postbacks keep the user's drop-down choices for
            // SaveCourseContact to read.
            if (!this.IsPostBack)
            {
                FillContent();
            }

            // Klickcounter
            if ( this.Query.NLDeliveryID != "0" )
            {
                CULabelling.LoadByName("course_common_B");
                if (!this.Page.IsPostBack)  if (!this.Page.IsPostBack)  this.Utility.SaveDeliveryClick(this.Query.NLDeliveryID, "-16", this.Contact.ContactID, "106", CULabelling.Fields["CourseSettings"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));
            }           
            
        }

        private void Labelling()
        {
            // Dynamische Formulierungen
            CULabelling.LoadByName("course_properties_B");
            IntroLabel.InnerHtml            = CULabelling.Fields["IntroLabel"].Value;           
            IntervalLabel.Text              = CULabelling.Fields["IntervalLabel"].Value;            
            HourLabel.Text                  = CULabelling.Fields["HourLabel"].Value;
            MessageLabel.InnerHtml          = CULabelling.Fields["MessageLabel"].Value;
            SaveButton.Text                 = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut( CULabelling.Fields["SaveButton"].Value, true);
            DeleteButton.Text               = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DeleteButton"].Value, true);

            CULabelling.LoadByName("course_properties_C");
            DischargeTitleLabel.InnerHtml    =   CULabelling.Fields["DischargeTitleLabel"].Value;
            DischargeQuestionLabel.InnerHtml =  CULabelling.Fields["DischargeQuestionLabel"].Value;
            DischargeOKButton.Text  = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DischargeOKButton"].Value, true);
            DischargeNOKButton.Text  = Renmenex.ContentUpdate.Utility.EditorReplaceUmlaut(CULabelling.Fields["DischargeNOKButton"].Value, true);

            // ThanksURL comes from course_properties_C and is the redirect target after a
            // confirmed discharge.
            ThanksURL = CULabelling.Fields["ThanksURL"].Value;

        }

        private void FillContent()
        {           

            // Intervall
            IntervalDropDown.DataSource         = new DailyIntervals(Convert.ToInt32(Language));
            IntervalDropDown.DataBind();
            // Clearing the selection first leaves only the stored value selected. That value must
            // exist among the bound items, since FindByValue returns null when nothing matches.
            IntervalDropDown.SelectedIndex = -1;
            IntervalDropDown.Items.FindByValue(Course.IntervalContact.ToString()).Selected = true;

            // Stunde
            HourDropDown.DataSource         = new HourlyIntervals(Convert.ToInt32(Language));
            HourDropDown.DataBind();
            HourDropDown.SelectedIndex = -1;
            HourDropDown.Items.FindByValue(Course.HourContact.ToString()).Selected = true;

            
        }

        /// <summary>
        /// Writes both drop-down values and the given status through Course.saveCourseContact. The
        /// hour is read even when HourLi is hidden.
        /// </summary>
        private void SaveCourseContact(int Status)
        {
            Course.IntervalContact  = Convert.ToInt32(IntervalDropDown.SelectedValue);
            Course.HourContact      = Convert.ToInt32(HourDropDown.SelectedValue);
            Course.Status           = Status;
            Course.saveCourseContact();            
        }

        protected void SaveButton_Click(object sender, System.EventArgs e)
        {
           // Saves with status 3; the confirmed discharge path uses 9.
           SaveCourseContact(3);
        }

        protected void DeleteButton_Click(object sender, System.EventArgs e)
        {
            // Hides the interval list and Save button while the confirmation panel is shown.
            HidePanel(true);
            DischargePanel.Visible = true;
        }

        protected void DischargeOKButton_Click(object sender, System.EventArgs e)
        {
            SaveCourseContact(9);
            DischargePanel.Visible = false;
            // Response.Redirect ends the response here, after the status 9 record is saved.
            Response.Redirect(ThanksURL);
        }

        protected void DischargeNOKButton_Click(object sender, System.EventArgs e)
        {
            // Makes the interval list and Save button visible again and closes the panel without
            // saving.
            HidePanel(false);
            DischargePanel.Visible = false;
        }

        private void HidePanel(bool Hide)
        {
            IntervalUL.Visible      = !Hide;
            SaveButton.Visible          = !Hide;
        }
    }
}
