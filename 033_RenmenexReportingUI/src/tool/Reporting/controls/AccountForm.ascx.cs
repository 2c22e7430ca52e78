/*
 * Lets the user pick a company and a project through two suggestion boxes, set an end date and a
 * target status, and then run the accounting step, redirecting to the accounting report when it
 * succeeds. Each suggestion box keeps a visible text and a hidden id, and choosing one side fills
 * in the other. The chosen company id is kept in Session under "reportSelectedCompany". The search
 * buttons do not search here; they raise SearchContact or SearchProject for the hosting page,
 * which can write a result back through SetContact or SetProject.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Labelling = Renmenex.Labelling.Labelling;
using Renmenex.ContentUpdate;
using System.Web.SessionState;

namespace Renmenex.Reporting.UI.tool.Reporting.controls {
    public partial class AccountForm : System.Web.UI.UserControl {

        /// <summary>
        /// Created anew in every Page_Load, so the postback handlers below can use it as well as
        /// the first render.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;


        public event Delegates.ActionEventHandler SearchContact;
        public event Delegates.ProjectSearchHandler SearchProject;

        /// <summary>
        /// Loads the contact and shows its company, then empties the project box so no project
        /// picked for the previous company stays selected.
        /// </summary>
        public void SetContact(string contactid) {
            Renmenex.Contact.Contact ctc = new Renmenex.Contact.Contact(contactid);
            KundeSuggestionBox.HiddenField.Value = ctc.ContactID;
            KundeSuggestionBox.TextBox.Text = ctc.Company;
            ProjectSuggestionBox.HiddenField.Value = "";
            ProjectSuggestionBox.TextBox.Text = "";
        }

        public void SetCursor() {
            Utility.SetFocus(KundeSuggestionBox.TextBox);
        }

        /// <summary>
        /// Fills both boxes from one project, so the shown company is always the project's own
        /// company.
        /// </summary>
        public void SetProject(string pid) {
            Project project = new Project(pid);
            ProjectSuggestionBox.HiddenField.Value = project.MainProjectID.ToString();
            ProjectSuggestionBox.TextBox.Text = project.ProjectName;
            KundeSuggestionBox.HiddenField.Value = project.CompanyID.ToString();
            KundeSuggestionBox.TextBox.Text = project.CompanyName;
        }

        protected void Page_Load(object sender, System.EventArgs e) {
            // If reading Identity.UILanguageId throws, the empty catch leaves MaskLanguage at its
            // field default of 0, and the labels are built for that value.
            try {
                MaskLanguage = Identity.UILanguageId;
            } catch {
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            // Labels, dropdown items and client script hooks are set only on the first request,
            // and postbacks rely on the controls keeping them.
            if (!IsPostBack) {
                Labelling();
                Report.FillReportStatusDropDown(ref StatusDDL, false);
                StatusDDL.SelectedValue = "2";
                DauerbisBox.Attributes.Add("onblur", "validatesingledate('" + DauerbisBox.ClientID + "')");
                // The same script is wired to both suggestion popups and the calendar. While any
                // of them is open it calls hidedropdowns with 'hidden', and the hiding handlers on
                // the next line call it with 'visible' again.
                KundeSuggestionBox.OnShowing = ProjectSuggestionBox.OnShowing = ModalCalendarExtender.OnClientShown = "function(){hidedropdowns('liste', 'hidden');}";
                KundeSuggestionBox.OnHiding = ProjectSuggestionBox.OnHiding = ModalCalendarExtender.OnClientHidden = "function(){hidedropdowns('liste', 'visible');}";
            }
        }

        private void Labelling() {
            //Set Labels or Buttons
            KundeSuggestionBox.Caption = CULabelling.getString("KundeLabel");
            ProjectSuggestionBox.Caption = CULabelling.getString("ProjectLabel");
            DauerbisLabel.Text = CULabelling.getString("DauerbisLabel");
            StatusLabel.Text = CULabelling.getString("StatusNachLabel");
            VerbuchenButton.Text = CULabelling.getString("VerbuchenLabel");
            Title.InnerText = CULabelling.getString("ProjektVerbuchenLaben");
            SearchButton.AlternateText = CULabelling.getString("KundeSuchenLabel");
            ProjectSearchButton.AlternateText = CULabelling.getString("ProjektSuchenLabel");
        }

        /// <summary>
        /// Raised by either suggestion box, and the sender decides which side changed. A company
        /// choice takes the project returned by company.GetSingleProject if there is one (index 0
        /// is the id, index 1 the name) and moves focus to the date. Otherwise it empties the
        /// project box and focuses it.
        /// </summary>
        protected void SuggestionBox_TextChanged(object sender, Object value) {
            if (sender.Equals(KundeSuggestionBox)) {
                Session["reportSelectedCompany"] = value;
                string[] retvals = company.GetSingleProject(value.ToString());
                if (retvals.Length > 0) {
                    ProjectSuggestionBox.TextBox.Text = retvals[1];
                    ProjectSuggestionBox.HiddenField.Value = retvals[0];
                    Utility.SetFocus(DauerbisBox);
                } else {
                    ProjectSuggestionBox.HiddenField.Value = "";
                    ProjectSuggestionBox.TextBox.Text = "";
                    Utility.SetFocus(ProjectSuggestionBox.TextBox);
                }
                // Passes the current company id on to the project box after either branch above.
                ProjectSuggestionBox.CompanyId = this.KundeSuggestionBox.HiddenField.Value;
            } else {
                // A project value that converts to 0 is ignored, and the company box stays as it
                // is.
                if ((sender.Equals(ProjectSuggestionBox)) && (DB.ToInt32(value) != 0)) {
                    Project project = new Project(value);
                    KundeSuggestionBox.TextBox.Text = project.CompanyName;
                    KundeSuggestionBox.HiddenField.Value = project.CompanyID.ToString();
                    Session["reportSelectedCompany"] = project.CompanyID;
                }
            }
        }

        protected void SearchButton_Click(object sender, ImageClickEventArgs e) {
            SearchContact("2", KundeSuggestionBox.TextBox.Text);
        }

        /// <summary>
        /// Empty or "0" hidden ids both reach RunAccounting as "0", and an empty end date becomes
        /// today's date in dd.MM.yyyy form.
        /// </summary>
        protected void VerbuchenButton_Click(object sender, EventArgs e) {
            string kundeId = "0";
            string projectId = "0";
            string dateTo = "0";
            string status = "0";

            if ((KundeSuggestionBox.HiddenField.Value != "0") && (KundeSuggestionBox.HiddenField.Value != "")) {
                kundeId = KundeSuggestionBox.HiddenField.Value;
            }
            if ((ProjectSuggestionBox.HiddenField.Value != "0") && (ProjectSuggestionBox.HiddenField.Value != "")) {
                projectId = ProjectSuggestionBox.HiddenField.Value;
            }
            if (DauerbisBox.Text != "") {
                dateTo = DauerbisBox.Text;
            } else {
                dateTo = DateTime.Today.ToString("dd.MM.yyyy");
            }
            status = StatusDDL.SelectedValue;

            // The result decides the outcome. 0 shows the error texts and -1 shows the no-entries
            // texts. Any other value becomes accounting_id in the report link, with the form's
            // display texts URL-encoded alongside it.
            int retval = Accounting.RunAccounting(kundeId, projectId, dateTo, status);
            if (retval == 0) {
                ErrorLiteral.Text = CULabelling.getString("VerbuchenErrorMessage");
                Error2Literal.Text = CULabelling.getString("Verbuchen2ErrorMessage");
            } else if (retval == -1) {
                ErrorLiteral.Text = CULabelling.getString("VerbuchenNoEntriesMessage");
                Error2Literal.Text = CULabelling.getString("Verbuchen2NoEntriesMessage");
            } else {
                Response.Redirect("../reports/showreport.aspx?report=RE_Accounting_Report&accounting_id=" + retval + "&kunde=" + HttpUtility.UrlEncode(KundeSuggestionBox.TextBox.Text) + "&projekt=" + HttpUtility.UrlEncode(ProjectSuggestionBox.TextBox.Text) + "&bisdatum=" + HttpUtility.UrlEncode(DauerbisBox.Text) + "&endstatus=" + HttpUtility.UrlEncode(StatusDDL.SelectedItem.Text) + "");
            }

        }
        /// <summary>
        /// Hands the typed project text and the hidden company id to the host page's handler.
        /// </summary>
        protected void ProjectSearchButton_Click(object sender, ImageClickEventArgs e) {
            SearchProject("2", ProjectSuggestionBox.TextBox.Text, KundeSuggestionBox.HiddenField.Value);
        }
    }
}
