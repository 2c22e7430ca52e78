/*
 * Drives an ASP.NET form control for creating or editing a single project: on first load it sets
 * localized captions, fills the lists and, for users who are not project managers, disables the
 * inputs. The project id and a new-project flag are kept in view state across postbacks; id "0"
 * means "not yet saved", so saving inserts and then stores the new id, after which saving updates.
 * Picking a customer fills the contact-person list from that customer's employees, and a custom
 * server validator checks names, selections and the date range before saving. The host page has to
 * subscribe the three events, because the code raises them without a null check.
 */
using System;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex;
using Renmenex.Reporting;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Labelling;

namespace Renmenex.Reporting.UI.tool.Reporting.controls
{
    /// <summary>
    /// User control that the hosting page drives through NewProject, ProjectID, SetContact,
    /// FillFields and RefreshServiceDDL, and that reports back through its three events.
    /// </summary>
    public class projectform : System.Web.UI.UserControl
    {
        protected UpdatePanel FormPanel;
        protected HtmlGenericControl TitleLabel;
        protected CustomValidator KundeValidator;
        protected Label ProjectNameLabel;
        protected TextBox ProjectNameBox;
        protected SuggestionBox KundeSuggestionBox;
        protected ImageButton SearchButton;
        protected Label KontaktpersonLabel;
        protected DropDownList KontaktpersonDDL;
        protected Label ZuständigLabel;
        protected DropDownList ZuständigDDL;
        protected Label DauerVonLabel;
        protected TextBox DauerVonBox;
        protected ImageButton ModalCalendarButton;
        protected AjaxControlToolkit.CalendarExtender ModalCalendarExtender;
        protected Label DauerBisLabel;
        protected TextBox DauerBisBox;
        protected ImageButton ModalCalendarButton2;
        protected AjaxControlToolkit.CalendarExtender CalendarExtender1;
        protected Label VerrechnungLabel;
        protected DropDownList VerrechnungDDL;
        protected Label StatusLabel;
        protected TextBox StatusBox;
        protected Label DienstleistungLabel;
        protected DropDownList DienstleistungDDL;
        protected Label BeschreibungLabel;
        protected Label ZeichenLabel;
        protected Label ZeichenCounter;
        protected TextBox BeschreibungBox;
        protected LinkButton CancelButton;
        protected LinkButton SaveButton;

        /// <summary>
        /// Label lookup for the current UI language, rebuilt on every request in Page_Load so that
        /// the later click handlers and FillFields can use it.
        /// </summary>
        protected Renmenex.Labelling.Labelling CULabelling;
        protected int MaskLanguage;

        public event Delegates.ActionEventHandler TriggerAction;
        public event Delegates.ActionEventHandler NewContact;
        public event Delegates.ActionEventHandler SearchContact;

        /// <summary>
        /// The getter parses the stored view state value directly, so NewProject must have been set
        /// on this control before it is first read; Page_Load reads it on every request. Setting it
        /// to true also empties the form.
        /// </summary>
        public bool NewProject
        {
            get { return bool.Parse(this.ViewState["new"].ToString()); }
            set
            {
                this.ViewState.Add("new", value.ToString());
                if (value)
                    this.ClearForm();
            }
        }

        /// <summary>
        /// Returns "0" while no id is stored; SaveButton_Click treats "0" as "insert a new
        /// project", and ClearForm removes the key to get back to that state.
        /// </summary>
        public string ProjectID
        {
            get { return this.ViewState["pid"] != null ? this.ViewState["pid"].ToString() : "0"; }
            set 
            {
                if (this.ViewState["pid"] != null)
                    this.ViewState["pid"] = value.ToString();
                else
                    this.ViewState.Add("pid", value.ToString());
            }
        }

        #region events
        protected void Page_Load(object sender, EventArgs e)
        {
            // Client ids are used because the rendered element ids differ from the server ids;
            // both boxes and both calendars call the same script with both ids, so the range is
            // rechecked whichever end changes.
            this.DauerVonBox.Attributes.Add("onblur", "validatedate('" + this.DauerVonBox.ClientID + "', '" + this.DauerBisBox.ClientID + "')");
            this.DauerBisBox.Attributes.Add("onblur", "validatedate('" + this.DauerVonBox.ClientID + "', '" + this.DauerBisBox.ClientID + "')");
            this.ModalCalendarExtender.OnClientDateSelectionChanged = "function(){validatedate('" + this.DauerVonBox.ClientID + "', '" + this.DauerBisBox.ClientID + "');}";
            this.CalendarExtender1.OnClientDateSelectionChanged = "function(){validatedate('" + this.DauerVonBox.ClientID + "', '" + this.DauerBisBox.ClientID + "');}";

            //Request the language label via language identification 
            try {MaskLanguage=Renmenex.ContentUpdate.Identity.UILanguageId;}
            catch{}
            CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

            // Captions, list contents, the counter script and the permission check are set only on
            // the first request; postbacks keep what the controls already hold.
            if (!this.IsPostBack)
            {
                this.Labelling();
                this.FillDropdowns();
                this.ProjectNameBox.Focus();
                // The same counter script runs on key down and key up with a limit of 100, and the
                // counter starts at 100 to match the empty box.
                this.BeschreibungBox.Attributes["onkeydown"] =
                    this.BeschreibungBox.Attributes["onkeyup"] = string.Format("TextCounter('{0}','{1}',{2})", this.BeschreibungBox.ClientID,
                        this.ZeichenCounter.ClientID, "100");
                this.ZeichenCounter.Text = "100";

                this.InitSecurity();
            }
            // Runs on every request, so the service list stays disabled while a new project is
            // being entered; FillFields enables it again for project managers.
            this.DienstleistungDDL.Enabled = !this.NewProject; //false if creating project (default value)

            //js code for opening/closing dropdowns (workaround for rendering issues)
            this.ModalCalendarExtender.OnClientShown = this.CalendarExtender1.OnClientShown = this.KundeSuggestionBox.OnShowing = "function(){hidedropdowns('" + this.FormPanel.ClientID + "', 'hidden');}";
            // While a calendar or the customer suggestion popup is open, the dropdowns inside
            // FormPanel are hidden, and they are shown again when it closes.
            this.ModalCalendarExtender.OnClientHidden = this.CalendarExtender1.OnClientHidden = this.KundeSuggestionBox.OnHiding = "function(){hidedropdowns('" + this.FormPanel.ClientID + "', 'visible');}";
        }

        /// <summary>
        /// Called only on the first request; users who are project managers keep every input
        /// enabled.
        /// </summary>
        private void InitSecurity()
        {
            //disable controls when no project manager is currently logged in
            if (!Utility.IsProjectManager(Utility.GetIntranetUser(this.Page)))
            {
                Utility.DisableControl(this.ProjectNameBox);
                Utility.DisableControl(this.KundeSuggestionBox.TextBox);
                Utility.DisableControl(this.SearchButton);
                Utility.DisableControl(this.KontaktpersonDDL);
                Utility.DisableControl(this.ZuständigDDL);
                Utility.DisableControl(this.DauerVonBox);
                Utility.DisableControl(this.ModalCalendarButton);
                Utility.DisableControl(this.DauerBisBox);
                Utility.DisableControl(this.ModalCalendarButton2);
                Utility.DisableControl(this.VerrechnungDDL);
                Utility.DisableControl(this.DienstleistungDDL);
                Utility.DisableControl(this.BeschreibungBox);
                Utility.DisableControl(this.SaveButton);
                Utility.DisableControl(this.CancelButton);
            }
        }
 
        /// <summary>
        /// Loads the chosen contact and puts its id in the hidden field, which is the value that
        /// validation and saving use, while the visible text shows the company name; the
        /// contact-person list is then rebuilt for it.
        /// </summary>
        public void SetContact(string contactid)
        {
            Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(contactid);
            this.KundeSuggestionBox.HiddenField.Value = c.ContactID;
            this.KundeSuggestionBox.TextBox.Text = c.Company;
            this.FillKontaktpersonDDL();
        }

        /// <summary>
        /// Keeps the selected value across the refill: the previous selection is read first, the
        /// list is rebuilt for the current ProjectID, and that value is then passed back to
        /// SetDropDownSelection.
        /// </summary>
        public void RefreshServiceDDL()
        {
            string sel = this.DienstleistungDDL.SelectedValue;
            this.DienstleistungDDL.Items.Clear();
            // int.Parse needs ProjectID to be numeric; with no stored id it parses "0".
            Project.FillServiceDropDown(ref this.DienstleistungDDL, int.Parse(this.ProjectID));
            Utility.SetDropDownSelection(ref this.DienstleistungDDL, sel, 0);
        }
        #endregion

        #region functions
        // Fills the DropDownMenus on the Mask by getting the Dropdownlists, the selected Entries given by the database (SelectedList) and the Type of the DDL
        // and set the selected Values on the right Entries in the DDL.
        private void FillDropdowns()
        {
            this.ZuständigDDL.Items.Clear();
            this.VerrechnungDDL.Items.Clear();

            // For a new project the responsible person defaults to the logged-in intranet user;
            // existing projects get their value later from FillFields.
            CU_Contact.FillCU_ContactDropDown(ref this.ZuständigDDL, null);
            if (this.NewProject)
            {//newly created projekt, set default value as current user
                Utility.SetDropDownSelection(ref this.ZuständigDDL, Utility.GetIntranetUserID(Utility.GetIntranetUser(this.Page)).ToString(), 0);
            }

            Report.FillReportProfitabilityDropDown(ref this.VerrechnungDDL);
            // An empty first entry at index 0 means no billing type is preselected.
            this.VerrechnungDDL.Items.Insert(0, new ListItem("", "", true));

            // Services are loaded per project id, so the list is only filled when editing an
            // existing project.
            if (!this.NewProject)
            {
                this.DienstleistungDDL.Items.Clear();
                Project.FillServiceDropDown(ref this.DienstleistungDDL, int.Parse(this.ProjectID));
            }
        }

        // Clears the Mask
        private void ClearForm()
        {
            this.ProjectNameBox.Text = "";
            this.KundeSuggestionBox.TextBox.Text = "";
            this.KundeSuggestionBox.HiddenField.Value = "";
            // SelectedIndex -1 clears the selection without removing the entries; the
            // contact-person and service lists are emptied further down.
            this.KontaktpersonDDL.SelectedIndex = -1;
            this.ZuständigDDL.SelectedIndex = -1;
            this.DauerVonBox.Text = "";
            this.DauerBisBox.Text = "";
            this.VerrechnungDDL.SelectedIndex = -1;
            this.DienstleistungDDL.SelectedIndex = -1;
            this.StatusBox.Text = "";
            this.BeschreibungBox.Text = "";

            // Removing the id makes ProjectID return "0" again, so the next save inserts instead
            // of overwriting the project that was shown.
            this.ViewState.Remove("pid");
            this.ViewState["new"] = true;

            //update suggestionbox if in async mode (i.e. ajax cancel, no post-back!)
            if (ScriptManager.GetCurrent(this.Page).IsInAsyncPostBack)
                this.NewContact(null, null);

            // Clears any invalid marking left over from an earlier failed validation on every
            // input.
            Utility.ValidateControl(this.ProjectNameBox);
            Utility.ValidateControl(this.KundeSuggestionBox.TextBox);
            Utility.ValidateControl(this.KontaktpersonDDL);
            Utility.ValidateControl(this.ZuständigDDL);
            Utility.ValidateControl(this.DauerVonBox);
            Utility.ValidateControl(this.DauerBisBox);
            Utility.ValidateControl(this.VerrechnungDDL);
            Utility.ValidateControl(this.DienstleistungDDL);
            Utility.ValidateControl(this.BeschreibungBox);

            this.DienstleistungDDL.Items.Clear();
            this.KontaktpersonDDL.Items.Clear();
            // After the reset the responsible person is selected as the current user again,
            // matching the default that FillDropdowns gives a new project.
            Utility.SetDropDownSelection(ref this.ZuständigDDL, Utility.GetIntranetUserID(Utility.GetIntranetUser(this.Page)).ToString(), 0);

            // Pushes the cleared values to the browser when the reset happens inside a partial
            // update.
            this.FormPanel.Update();
        }

        // Assigns the variable contents of the controls of the mask
        private void Labelling()
        {
            // The asterisks mark the four fields that KundeValidator_ServerValidate rejects when
            // empty: project name, customer, contact person and responsible person.
            this.ProjectNameLabel.Text = CULabelling.getString("ProjectNameLabel") + " *"; 
            this.KundeSuggestionBox.Caption = CULabelling.getString("KundeLabel") + " *"; ;
            this.KontaktpersonLabel.Text = CULabelling.getString("KontaktpersonLabel") + "*";
            this.ZuständigLabel.Text = CULabelling.getString("ZuständigLabel") + "*";
            this.DauerVonLabel.Text = CULabelling.getString("DauervonLabel");
            this.DauerBisLabel.Text = CULabelling.getString("BisLabel");
            this.VerrechnungLabel.Text = CULabelling.getString("VerrechnungLabel");
            this.DienstleistungLabel.Text = CULabelling.getString("DienstleistungLabel");
            this.StatusLabel.Text = CULabelling.getString("StatusLabel");
            this.BeschreibungLabel.Text = CULabelling.getString("DescriptionLabel");
            this.CancelButton.Text = CULabelling.getString("CancelButton");
            this.SaveButton.Text = CULabelling.getString("SaveButton");
            this.ZeichenLabel.Text = CULabelling.getString("ZeichenLabel") + ":";
            this.TitleLabel.InnerText = CULabelling.getString("CreateProjectLabel");
            this.SearchButton.AlternateText = CULabelling.getString("KundeSuchenLabel");
            this.ModalCalendarButton.AlternateText = CULabelling.getString("CalendarButton");
            this.ModalCalendarButton2.AlternateText = CULabelling.getString("CalendarButton");
        }
        #endregion

        #region form events

        // Save Button
        protected void SaveButton_Click(object sender, EventArgs e)
        {
            // IsValid includes the result of KundeValidator_ServerValidate, so nothing is written
            // while any field is marked invalid.
            if (this.Page.IsValid)
            {
                if (this.ProjectID != "0")
                {
                    // An existing project is overwritten with every form value, plus the current
                    // time and the logged-in contact's id.
                    Project.Update(this.ProjectID, this.ProjectNameBox.Text, this.BeschreibungBox.Text, this.ZuständigDDL.SelectedValue, this.KundeSuggestionBox.HiddenField.Value, this.KontaktpersonDDL.SelectedValue, this.DauerVonBox.Text, this.DauerBisBox.Text,
                        DateTime.Now, Identity.ContactId, this.VerrechnungDDL.SelectedValue, this.DienstleistungDDL.SelectedValue);
                    this.TriggerAction(null, null); //TriggerActions rauf
                }
                else
                {
                    int ProjectId = Project.Insert(this.ProjectNameBox.Text, this.BeschreibungBox.Text, this.ZuständigDDL.SelectedValue, this.KundeSuggestionBox.HiddenField.Value, this.KontaktpersonDDL.SelectedValue, this.DauerVonBox.Text, this.DauerBisBox.Text,
                        DateTime.Now, Identity.ContactId, this.VerrechnungDDL.SelectedValue, this.DienstleistungDDL.SelectedValue);
                    // Storing the returned id means the next click on Save updates this project
                    // instead of inserting it a second time.
                    this.ProjectID = ProjectId.ToString();
                    this.TriggerAction(null, null); //TriggerActions rauf
                }
                //Status
                Project p = new Project(this.ProjectID);
                // The status caption comes from a key built from the status value; for example
                // status 2 looks up "ProjectStatus2Label".
                this.StatusBox.Text = this.CULabelling.getString("ProjectStatus" + p.ProjectStatus + "Label");
                this.ProjectNameBox.Focus();
            }
        }

        // Cancel Button
        protected void CancelButton_Click(object sender, EventArgs e)
        {
            // ClearForm also drops the stored project id, so Cancel starts a fresh new project
            // instead of restoring the saved one.
            this.ClearForm();
            Utility.SetFocus(this.ProjectNameBox);
        }

        protected void SuggestionBox_TextChanged(object sender, object value)
        {
            // A customer counts as chosen only when the hidden id is neither empty nor "0"; typed
            // text alone does not count.
            if (sender.Equals(this.KundeSuggestionBox) && (this.KundeSuggestionBox.HiddenField.Value != "" && this.KundeSuggestionBox.HiddenField.Value != "0"))
            {
                this.FillKontaktpersonDDL();
                // Selecting the first employee makes the required contact-person check pass
                // without further input, as long as the customer has at least one employee.
                if (this.KontaktpersonDDL.Items.Count > 0)
                    this.KontaktpersonDDL.SelectedIndex = 0;
                Utility.SetFocus(this.KontaktpersonDDL);
                this.FormPanel.Update();
            }
            else
                this.KontaktpersonDDL.Items.Clear();
        }

        /// <summary>
        /// Does nothing when no customer id is set, so any existing entries stay; callers that need
        /// an empty list clear it themselves.
        /// </summary>
        private void FillKontaktpersonDDL()
        {
            if (this.KundeSuggestionBox.HiddenField.Value != "" && this.KundeSuggestionBox.HiddenField.Value != "0")
            {
                this.KontaktpersonDDL.Items.Clear();
                Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(this.KundeSuggestionBox.HiddenField.Value);
                // Each employee is shown by FullName and stored by ContactID, which is the value
                // that saving and FillFields' selection use.
                this.KontaktpersonDDL.DataSource = c.Employees;
                this.KontaktpersonDDL.DataValueField = "ContactID";
                this.KontaktpersonDDL.DataTextField = "FullName";
                this.KontaktpersonDDL.DataBind();
                
            }
        }
       
        // Check Function for the mask
        protected void KundeValidator_ServerValidate(object source, ServerValidateEventArgs args)
        {
            // Each failed check only sets args.IsValid to false and never back to true, so one
            // failure fails the page, while every check still runs and every bad field gets
            // marked.
            bool bisvalid = false;
            bool vonvalid = false;

            #region Validation of 'Dauer Bis'
            // An empty end date is allowed; only non-empty text for which ValidateDate returns "0"
            // is rejected.
            if (this.DauerBisBox.Text != "" && Utility.ValidateDate(this.DauerBisBox.Text) == "0")
            {//DauerBis not valid
                args.IsValid = false;
                Utility.InvalidateControl(this.DauerBisBox);
                Utility.SetFocus(this.DauerBisBox);
                bisvalid = false;
            }
            else
            {//DauerBis valid
                Utility.ValidateControl(this.DauerBisBox);
                bisvalid = true;
            }
            #endregion

            #region Validation of 'Dauer Von'
            if (this.DauerVonBox.Text != "" && Utility.ValidateDate(this.DauerVonBox.Text) == "0")
            {//DauerVon not valid
                args.IsValid = false;
                Utility.InvalidateControl(this.DauerVonBox);
                Utility.SetFocus(this.DauerVonBox);
                vonvalid = false;
            }
            else
            {//DauerVon valid
                Utility.ValidateControl(this.DauerVonBox);
                vonvalid = true;
            }
            #endregion
            #region Validation of the Difference between 'Dauer Von' and 'Dauer Bis'
            // The range is compared only when neither date failed its own check, which includes
            // the case where one or both boxes are empty. A "0" from CompareDates marks both boxes
            // invalid.
            if (bisvalid)
            {
                if (vonvalid && Utility.CompareDates(this.DauerVonBox.Text, this.DauerBisBox.Text) == "0")
                {
                    //Date Input false, Validation False
                    args.IsValid = false;
                    Utility.InvalidateControl(this.DauerVonBox);
                    Utility.InvalidateControl(this.DauerBisBox);
                    Utility.SetFocus(this.DauerVonBox);
                }
            }
            #endregion
            #region Validation of Zuständig
            // A list with nothing selected has SelectedIndex -1, which is the case after ClearForm
            // or when the list has no entries.
            if (this.ZuständigDDL.SelectedIndex < 0)
            {
                args.IsValid = false;
                Utility.InvalidateControl(this.ZuständigDDL);
            }
            else
            {
                Utility.ValidateControl(this.ZuständigDDL);
            }
            #endregion
            #region Validation of Kontaktperson
            if (this.KontaktpersonDDL.SelectedIndex < 0)
            {
                args.IsValid = false;
                Utility.InvalidateControl(this.KontaktpersonDDL);
            }
            else
            {
                Utility.ValidateControl(this.KontaktpersonDDL);
            }
            #endregion
            #region Validation of Kunde
            // Checks the hidden id rather than the visible text, so a typed company name that was
            // never picked from the suggestions fails.
            if (!(this.KundeSuggestionBox.HiddenField.Value != "" && this.KundeSuggestionBox.HiddenField.Value != "0"))
            {
                args.IsValid = false;
                Utility.InvalidateControl(this.KundeSuggestionBox.TextBox);
                Utility.SetFocus(this.KundeSuggestionBox.TextBox);
            }
            else
            {
                Utility.ValidateControl(this.KundeSuggestionBox.TextBox);
            }
            #endregion
            #region Validation of Projektname
            // Only an exactly empty string fails; text made only of spaces is accepted.
            if (this.ProjectNameBox.Text == "")
            { //if the first ProjectNameBox is empty
                args.IsValid = false;
                Utility.InvalidateControl(this.ProjectNameBox);
                Utility.SetFocus(this.ProjectNameBox);
            }
            else
            {
                //else:ProjectNameBox not empty
                Utility.ValidateControl(this.ProjectNameBox);
            }
            #endregion
        }

        /// <summary>
        /// Loads the project stored under ProjectID into the form, so the host has to set ProjectID
        /// first.
        /// </summary>
        public void FillFields()
        {
            Project p = new Project(this.ProjectID);
            this.ProjectNameBox.Text = p.ProjectName;
            this.KundeSuggestionBox.TextBox.Text = p.CompanyName;
            this.KundeSuggestionBox.HiddenField.Value = p.CompanyID.ToString();
            this.FillKontaktpersonDDL();
            this.DienstleistungDDL.Items.Clear();
            Project.FillServiceDropDown(ref this.DienstleistungDDL, int.Parse(this.ProjectID));
            Utility.SetDropDownSelection(ref this.KontaktpersonDDL, p.ContactID.ToString(), 0);
            Utility.SetDropDownSelection(ref this.ZuständigDDL , p.CUContactID.ToString(), -1);
            //Dates
            if (p.StartDate > DateTime.MinValue)
                this.DauerVonBox.Text = p.StartDate.ToString("dd.MM.yyyy");
            else
                this.DauerVonBox.Text = "";
            if (p.EndDate > DateTime.MinValue)
                this.DauerBisBox.Text = p.EndDate.ToString("dd.MM.yyyy");
            else
                this.DauerBisBox.Text = "";

            //VerrechnungDDL
            this.VerrechnungDDL.SelectedValue = p.VerrechnungsID.ToString();
            // Only project managers get the service list enabled, which undoes the disabling that
            // Page_Load applies to new projects.
            if (Utility.IsProjectManager(Utility.GetIntranetUser(this.Page)))
                this.DienstleistungDDL.Enabled = true;
            Utility.SetDropDownSelection(ref this.DienstleistungDDL, p.DienstleistungsID.ToString(), 0);
            //Status
            this.StatusBox.Text = this.CULabelling.getString("ProjectStatus" + p.ProjectStatus + "Label");

            this.BeschreibungBox.Text = p.ProjectDescription;
            // The counter shows the characters left out of 100; a 30-character description shows
            // 70.
            this.ZeichenCounter.Text = (100 - p.ProjectDescription.Length).ToString();
        }
        #endregion

        /// <summary>
        /// Fire the SearchContact event that requests the kontaktform ascx
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        protected void SearchButton_Click(object sender, System.Web.UI.ImageClickEventArgs e)
        {
            // Passes "1" and the currently typed customer text to the host's SearchContact
            // handler, which must be subscribed.
            this.SearchContact("1", this.KundeSuggestionBox.TextBox.Text);
        }
    }
}
