/*
 * Lets a contact view and set a course absence period. Page_Load loads the contact named by the
 * query-string value "p", labels the control in that contact's language, and on first load makes
 * sure an absence record exists and fills the From and To boxes from it. The Save and Delete
 * buttons both go through SaveAbsence, which checks the two dates, stores them with a status and
 * rebuilds the intro text with the status label. Labelling must run before SetAbsence, because
 * SetAbsence appends the Aktiv or Passiv text that Labelling reads to the intro that Labelling
 * sets.
 */
namespace Renmenex.PublicForms.UI
{
    using System;
    using System.Data;
    using System.Web;
    using System.Web.Security;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;


    using Renmenex.Contact;
    using ALD = Microsoft.ApplicationBlocks.Data;
    using Renmenex.ContentUpdate;
    using System.Globalization;

    public class CourseAbsence : System.Web.UI.UserControl
    {

        #region Implementierung
        #region Instanzen

        // Query
        private Query Query = new Query();

        // Adress-DLL
        private Address Address = new Address();

        // Utility-DLL
        private Utility Utility = new Utility();
        private UtilityCheck UtilityCheck = new UtilityCheck();

		// Contact-DLL und aktueller Datensatz
        protected Contact Contact;

        // Course-DLL
        protected Renmenex.Contact.Course Course;

        // Renmenex.ContentUpdate-DLL und aktuelle Sprache
        protected Renmenex.ContentUpdate.Language CULanguage;

        // Renmenex.ContentUpdate-DLL und aktuelle Beschriftungsfelder
        protected ContentUpdate.Field CULabelling;

        // Sprache
        protected String Language;
        /// <summary>
        /// Filled by Labelling and read only by SetAbsence, which appends one of them to the intro
        /// depending on the course status.
        /// </summary>
        protected String Aktiv;
        protected String Passiv;

        protected HtmlGenericControl IntroLabel;
        protected HtmlGenericControl MessageInfo;
        protected HtmlGenericControl MessageLabel;
        protected Label FromLabel;
        protected TextBox FromTextBox;
        protected CustomValidator cusvDateFrom;
        protected Label ToLabel;
        protected TextBox ToTextBox;
        protected CustomValidator cusvDateTo;
        protected Button SaveButton;
        protected Button DeleteButton;

        #endregion

        #region Events

        protected void Page_Load(Object sender, EventArgs e)
        {
            Course = new Renmenex.Contact.Course();

            Contact = new Contact();

            CULanguage = new Renmenex.ContentUpdate.Language();
            CULabelling = new ContentUpdate.Field();

            // The contact comes from the "p" query-string value, or "0" when it is absent. Its
            // LanguageID then picks the label language, so the contact must be loaded before any
            // labels.
            Contact.Load(Query.CourseSettingsQuery(Utility.GetQueryString("p", "0")));

            CULabelling.LanguageCode = Convert.ToInt32(CULanguage.GetActiveLanguage(Contact.LanguageID));
            Labelling();

            MessageInfo.Visible = false;

            if (!Page.IsPostBack)
            {
                // Only on the first request does SetAbsence load or create the record and the
                // boxes get its dates in dd.MM.yyyy. That is ParseDate's first format, so
                // unchanged values parse back on save. On postbacks the boxes keep the user's
                // input.
                SetAbsence();

                FromTextBox.Text = Course.StartDate.ToString("dd.MM.yyyy");
                ToTextBox.Text = Course.EndDate.ToString("dd.MM.yyyy");
            }

            // With a delivery ID other than "0", the first load records a click using the
            // CourseAbsence text from the course_common_B set; postbacks do not record it again.
            if (Query.NLDeliveryID != "0")
            {
                CULabelling.LoadByName("course_common_B");

                if (!Page.IsPostBack)
                    Utility.SaveDeliveryClick(Query.NLDeliveryID, "-15", Contact.ContactID, "105", CULabelling.Fields["CourseAbsence"].Value, Renmenex.PublicForms.UI.Utility.IsAdminClick(Request));                   
            }
        }

        /// <summary>
        /// Fills the captions, button texts and both status texts from the course_absence_B set;
        /// SetTextLabelling then sets the intro.
        /// </summary>
        private void Labelling()
        {
            CULabelling.LoadByName("course_absence_B");

            FromLabel.Text = CULabelling.Fields["FromLabel"].Value;
            ToLabel.Text = CULabelling.Fields["ToLabel"].Value;
            MessageLabel.InnerText = CULabelling.Fields["MessageLabel"].Value;

            // Buttons
            SaveButton.Text = CULabelling.Fields["SaveButton"].Value.EditorReplaceUmlaut(true);
            DeleteButton.Text = CULabelling.Fields["DeleteButton"].Value.EditorReplaceUmlaut(true);

            Aktiv = CULabelling.Fields["ActivLabel"].Value;
            Passiv = CULabelling.Fields["PassivLabel"].Value;

            //Textbeschriftung

            SetTextLabelling();

        }


        /// <summary>
        /// Resets IntroLabel to the plain intro, dropping any status text appended earlier;
        /// SaveAbsence relies on this before it calls SetAbsence again.
        /// </summary>
        private void SetTextLabelling()
        {
            CULabelling.LoadByName("course_absence_B");

            //Einleitungstext
            IntroLabel.InnerHtml = CULabelling.Fields["IntroLabel"].Value;
        }


        /// <summary>
        /// Loads the contact's absence into Course, then appends the active label when Status is 3
        /// and the passive label for any other status.
        /// </summary>
        private void SetAbsence()
        {
            //AbsenceID, StartDate, EndDate, Status laden anhand ContactID

            Course.ContactID = Convert.ToInt32(Contact.ContactID);
            Course.searchAbsence();

            //wird noch kein Abwesenheitszeitraum angelegt -> Inaktiv setzen
            if (Course.AbsenceID == 0)
            {

                // With no stored absence (AbsenceID 0), a record is created with both dates one
                // day before now and status 9. It is then searched again so Course holds the
                // stored values, and a first visit shows the previous day in both boxes.
                Course.StartDate = DateTime.Now.AddDays(-1.0);
                Course.EndDate = DateTime.Now.AddDays(-1.0);
                Course.Status = 9;
                Course.saveAbsence();

                //Zeitraum, Status laden
                Course.searchAbsence();
            }


            //Aktivstatus anzeigen
            if (Course.Status == 3)
            {
                IntroLabel.InnerHtml = IntroLabel.InnerHtml + Aktiv;
            }
            else
            {
                IntroLabel.InnerHtml = IntroLabel.InnerHtml + Passiv;
            }

        }


        #region Methodenimplementierungen

        /// <summary>
        /// Save stores the entered period with status 3, which SetAbsence shows as active; Delete
        /// stores it with status 9, shown with the passive label.
        /// </summary>
        protected void SaveButton_Click(Object sender, EventArgs e)
        {
            SaveAbsence(3);
        }

        protected void DeleteButton_Click(Object sender, EventArgs e)
        {
            SaveAbsence(9);
        }

        private void SaveAbsence(int Status)
        {
            // ParseDate returns DateTime.MinValue for input it cannot parse, including an empty
            // box. Each validator is marked invalid when its box fails, and the method returns
            // before anything is stored.
            DateTime startDate = ParseDate(FromTextBox.Text);
            DateTime endDate = ParseDate(ToTextBox.Text);
            cusvDateFrom.IsValid = startDate != DateTime.MinValue;
            cusvDateTo.IsValid = endDate != DateTime.MinValue;
            if (!cusvDateFrom.IsValid || !cusvDateTo.IsValid)
            {
                return;
            }

            // Searching first loads the contact's current absence into Course, whose dates and
            // status are then overwritten and saved.
            Course.ContactID = Convert.ToInt32(Contact.ContactID);
            Course.searchAbsence();

            Course.StartDate = startDate;
            Course.EndDate = endDate;
            Course.Status = Status;
            Course.saveAbsence();

            // After saving, the intro is rebuilt and the status reloaded, so the displayed label
            // matches the status just stored.
            MessageInfo.Visible = true;

            //Textbeschriftung

            SetTextLabelling();
            SetAbsence();

            // A change is counted on every successful save with a delivery ID, whereas the click
            // is recorded only on first load.
            if (Query.NLDeliveryID != "0")
            {
                Utility.SaveDeliveryChangeCount(Query.NLDeliveryID, "-15", Contact.ContactID);
            }
        }

        /// <summary>
        /// DateTime aus String - umwandeln
        /// </summary>
        /// <returns>gibt ein DateTime-Objekt zurück</returns>
        private DateTime ParseDate(string strDate)
        {
            // Accepts one- or two-digit day and month, optionally with a time, plus year-first
            // variants. The current culture supplies the AM/PM designators for tt. Whitespace
            // around the input is trimmed. On failure TryParseExact leaves outDateTime at its
            // default, which equals DateTime.MinValue.
            string[] formats = new string[] { 
            "dd.MM.yyyy", "d.M.yyyy",
            "dd.MM.yyyy HH:mm:ss", "d.M.yyyy h:mm:ss", "d.M.yyyy hh:mm tt", 
            "d.M.yyyy hh tt", "d.M.yyyy HH:mm", "yyyy.M.d", "yyyy.M.d HH:mm:ss" };

            DateTime outDateTime;
            DateTime.TryParseExact(strDate.Trim(), formats, CultureInfo.CurrentCulture, DateTimeStyles.None, out outDateTime);
            return outDateTime;
        }

        #endregion Methodenimplementierungen
        #endregion Events
        #endregion Implementierung
    }
}
