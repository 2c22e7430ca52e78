/*
 * Copies an existing project into a new one through a web form. Assigning ProjectID fills the form
 * from the source project: its name, plus its subprojects and services in two grids, with customer
 * and contact cleared. Choosing a customer in the suggestion box reloads the contact dropdown with
 * that customer's employees. On a valid postback, the copy button inserts the new project, copies
 * each checked subproject and service row, relinks the project's main service if it was copied,
 * and raises ProjectCopied with the new id. A server validator first checks both date boxes and
 * their order.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Renmenex.Reporting;
using AjaxControlToolkit;
using Renmenex.Contact;

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    public partial class CopyProjectForm :System.Web.UI.UserControl
    {
        #region Fields
        /// <summary>
        /// Kept in ViewState under "pid" so it survives postbacks; reads "0" until a value is set.
        /// </summary>
        public String ProjectID
        {
            get
            {
                if (this.ViewState["pid"] != null)
                {
                    return this.ViewState["pid"].ToString();
                }
                return "0";
            }
            set
            {
                // Setting the id at once reloads every field and grid from the database, so any
                // user input in the form is replaced by the source project's data.
                this.ViewState.Add("pid", value.ToString());
                Initfields();
            }
        }

        /// <summary>
        /// Raised after the copy finishes, with a null first argument and the new project id as the
        /// second.
        /// </summary>
        public event Delegates.ActionEventHandler ProjectCopied;
        #endregion

        #region Page

        protected void Page_Load(object sender, EventArgs e)
        {
            // If reading the language id throws, the error is swallowed and MaskLanguage keeps its
            // current value, which is 0 on a freshly created control.
            try
            {
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch{}

            // Rebuilt on every request, including postbacks, because it is a plain field and is
            // not kept in ViewState.
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
            // Client script hooks and label texts are assigned only on the first load; postbacks
            // do not reassign them here.
            if (!IsPostBack) {
                // Leaving either date box calls validatedate with the client ids of both boxes, so
                // the pair is checked whichever box changed.
                dauervonbox.Attributes.Add("onblur", "validatedate('" + dauervonbox.ClientID + "', '" + dauerbisbox.ClientID + "')");
                dauerbisbox.Attributes.Add("onblur", "validatedate('" + dauervonbox.ClientID + "', '" + dauerbisbox.ClientID + "')");
                CalendarExtender1.OnClientDateSelectionChanged = "function(){validatedate('" + dauervonbox.ClientID + "', '" + dauerbisbox.ClientID + "');}";
                CalendarExtender2.OnClientDateSelectionChanged = "function(){validatedate('" + dauervonbox.ClientID + "', '" + dauerbisbox.ClientID + "');}";

                // A single string is assigned to three properties: whenever the customer
                // suggestions or either calendar opens, hidedropdowns gets 'hidden', and the next
                // statement sends 'visible' when they close.
                this.KundeSuggestionBox.OnShowing = this.CalendarExtender1.OnClientShown = this.CalendarExtender2.OnClientShown = "function(){hidedropdowns('liste', 'hidden');}";
                this.KundeSuggestionBox.OnHiding = this.CalendarExtender1.OnClientHidden = this.CalendarExtender2.OnClientHidden = "function(){hidedropdowns('liste', 'visible');}";
                this.Labelling();
            }
        }
        #endregion

        #region Methods
        private void Labelling() {
            ProjectNameLabel.Text = CULabelling.getString("ProjectNameLabel");
            KundeSuggestionBox.Caption = CULabelling.getString("KundeLabel");
            KontaktpersonLabel.Text = CULabelling.getString("ContactPersonLabel");
            dauervonlabel.Text = CULabelling.getString("DateFromLabel");
            dauerbislabel.Text = CULabelling.getString("BisLabel");
            SubProjectLabel.InnerText = CULabelling.getString("SubProjectLabel");
            DLLabel.InnerText = CULabelling.getString("DienstleistungenLabel");
            CopyButton.Text = CULabelling.getString("CopyProjectButton");
            dauervonbutton.AlternateText = CULabelling.getString("CalendarButton");
            dauerbisbutton.AlternateText = CULabelling.getString("CalendarButton");
        }

        private void Initfields() {
            // The source project is read by id; only its name is put into the form, while customer
            // and contact are cleared rather than taken over.
            Project p = new Project(ProjectID);
            this.ProjectNameTextBox.Text = p.ProjectName;

            this.KundeSuggestionBox.HiddenField.Value = this.KundeSuggestionBox.TextBox.Text = "";
            this.KontaktpersonDDL.Items.Clear();

            DataSet dt = Project.GetSubprojects(ProjectID, false);
            this.SubProjectGrid.DataSource = dt;
            // Each grid's key column is what the copy handler reads through DataKeys[row][0] to
            // find the source record of each ticked row.
            this.SubProjectGrid.DataKeyNames = new string[1] { "sub_project_id" };
            this.SubProjectGrid.DataBind();

            this.DLGrid.DataSource = Project.GetServices(ProjectID, false);
            this.DLGrid.DataKeyNames = new string[1] { "hourly_rate_id" };
            this.DLGrid.DataBind();

            Utility.SetFocus(this.KundeSuggestionBox.TextBox);
        }

        protected void SuggestionBox_TextChanged(Object sender, Object value) {
            // An empty hidden value or "0" counts as no customer, which empties the contact list;
            // any other id loads that customer's contacts.
            if (sender.Equals(this.KundeSuggestionBox) && this.KundeSuggestionBox.HiddenField.Value != "" && this.KundeSuggestionBox.HiddenField.Value != "0")
            {
                FillKontaktpersonDDL();
                // The first contact is preselected whenever the list is not empty.
                if (KontaktpersonDDL.Items.Count > 0) KontaktpersonDDL.SelectedIndex = 0;
            }
            else {
                this.KontaktpersonDDL.Items.Clear();
            }
        }

        private void FillKontaktpersonDDL() {
            this.KontaktpersonDDL.Items.Clear();
            // The hidden field holds the chosen customer's id; its employees supply ContactID as
            // each item's value and FullName as its text.
            Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(this.KundeSuggestionBox.HiddenField.Value);
            this.KontaktpersonDDL.DataSource = c.Employees;
            this.KontaktpersonDDL.DataValueField = "ContactID";
            this.KontaktpersonDDL.DataTextField = "FullName";
            this.KontaktpersonDDL.DataBind();
        }

        protected void DLGrid_RowDataBound(object sender, GridViewRowEventArgs e) {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                // A service row's checkbox starts ticked when its "active" column is true, so
                // active services are preselected for copying.
                CheckBox c = (CheckBox)e.Row.FindControl("chkb");
                DataRowView dr = (DataRowView)e.Row.DataItem;
                c.Checked = DB.ToBoolean(dr["active"]);
            }
        }

        protected void CopyButton_Click(object sender, EventArgs e) {
            // Nothing is written if any validator on the page failed, including the date check
            // below.
            if (Page.IsValid) {
                String projectname = this.ProjectNameTextBox.Text;
                String contactpersonid = this.KontaktpersonDDL.SelectedValue;
                String dateto = this.dauervonbox.Text;
                String datefrom = this.dauerbisbox.Text;
                String customerid = this.KundeSuggestionBox.HiddenField.Value;
                // The source project supplies the description, CU contact and VerrechnungsID,
                // while the form supplies the name, customer, contact and dates. The last argument
                // starts as null and is set later only if the project's own service is copied.
                Project p = new Project(ProjectID);
                Int32 newProjectId = Project.Insert(projectname, p.ProjectDescription, p.CUContactID, customerid, contactpersonid, dateto, datefrom, DateTime.Now, Renmenex.ContentUpdate.Identity.ContactId, p.VerrechnungsID, null);
                // Only ticked subproject rows are copied, each looked up through the grid's data
                // key.
                foreach (GridViewRow gvr in this.SubProjectGrid.Rows) {
                    CheckBox c = (CheckBox)gvr.FindControl("chkb");
                    if (c.Checked) {
                        CopySubProject(this.SubProjectGrid.DataKeys[gvr.RowIndex][0].ToString(), newProjectId);
                    }
                }

                foreach (GridViewRow gvr in this.DLGrid.Rows) {
                    CheckBox c = (CheckBox)gvr.FindControl("chkb");
                    if (c.Checked) {
                        Int32 intid=CopyDL(this.DLGrid.DataKeys[gvr.RowIndex][0].ToString(), newProjectId);
                        // When the copied service is the source's DienstleistungsID, the new
                        // project is updated to point at the new copy. Example: with source
                        // service 12 and rows 12 and 15 ticked, two services are inserted and
                        // Update runs once, with the id returned for 12.
                        if (p.DienstleistungsID.ToString() == this.DLGrid.DataKeys[gvr.RowIndex][0].ToString())
                        {
                            Project.Update(newProjectId, projectname, p.ProjectDescription, p.CUContactID, customerid, contactpersonid, dateto, datefrom, DateTime.Now, Renmenex.ContentUpdate.Identity.ContactId, p.VerrechnungsID, intid);
                        }
                    }
                }
                // Raised only after all ticked rows have been copied.
                ProjectCopied(null,newProjectId);
            }
        }
        private Int32 CopySubProject(String subprojectid, Int32 projectid) {
            // Copies the name, description, CU contact, expected time, Default_Verrechenbarkeit
            // and Default_Service; two arguments are passed as null, and the creation time and
            // creator are set to now and the signed-in contact.
            SubProject sp = new SubProject(subprojectid);
            return SubProject.Insert(projectid, sp.SubProjectName, sp.Description, sp.CUContactID, null, null, sp.ExpectedTime, DateTime.Now, Renmenex.ContentUpdate.Identity.ContactId, sp.Default_Verrechenbarkeit,sp.Default_Service);
        }
        private Int32 CopyDL(String dlid, Int32 projectid) {
            // Only the service type and rate come from the source; the third argument is always
            // true whatever the source row's active state, and the new id is returned so the
            // caller can relink the main service.
            Service serv = new Service(dlid);
            return Service.Insert(serv.ServiceTypeID, serv.Rate, true, projectid, DateTime.Now, Renmenex.ContentUpdate.Identity.ContactId);
        }
        /// <summary>
        /// args.IsValid is only ever set to false here, so the result keeps its incoming value
        /// unless a check fails.
        /// </summary>
        protected void CustomValidator_ServerValidate(Object source, ServerValidateEventArgs args) {
            Boolean resultDateto = false;
            Boolean resultDatefrom = false;
            // A non-empty date for which Utility.ValidateDate returns "0" is marked invalid and
            // focused; an empty or accepted box is marked valid, so a missing date never fails on
            // its own.
            if (this.dauerbisbox.Text != "" && Utility.ValidateDate(this.dauerbisbox.Text) == "0")
            {
                args.IsValid = false;
                Utility.InvalidateControl(dauerbisbox);
                Utility.SetFocus(dauerbisbox);
                resultDateto = false;
            }
            else {
                Utility.ValidateControl(dauerbisbox);
                resultDateto = true;
            }

            if (this.dauervonbox.Text != "" && Utility.ValidateDate(this.dauervonbox.Text) == "0")
            {
                args.IsValid = false;
                Utility.InvalidateControl(dauervonbox);
                Utility.SetFocus(dauervonbox);
                resultDatefrom = false;
            }
            else {
                Utility.ValidateControl(dauervonbox);
                resultDatefrom = true;
            }
            // The order check runs only when both boxes passed, and empty boxes count as passed. A
            // "0" from CompareDates on the von and bis texts marks both boxes invalid and focuses
            // the von box.
            if (resultDateto)
            {
                if (resultDatefrom && Utility.CompareDates(this.dauervonbox.Text, this.dauerbisbox.Text) == "0")
                {
                    args.IsValid = false;
                    Utility.InvalidateControl(dauervonbox);
                    Utility.InvalidateControl(dauerbisbox);
                    Utility.SetFocus(dauervonbox);
                }
            }
        }
        #endregion
    }
}
