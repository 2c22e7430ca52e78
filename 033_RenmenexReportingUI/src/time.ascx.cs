/*
 * Code-behind for a user control that edits one time report entry: start and end time, company,
 * project, subproject, service, rate, profitability, status and text. The containing page sets
 * CurrentReportDate, CU_Contact and ReportId. Setting ReportId loads the stored report through
 * FillFields, which ignores an empty id or "0". Choosing a company or a project cascades into the
 * other suggestion box and into the subproject, service and profitability dropdowns. Saving
 * inserts or updates the report, clears the form with ResetControls and notifies the page through
 * events.
 */
using System;

namespace Renmenex.Reporting.UI
{
	/// <summary>
	///		This is the UserControl used to edit a report entry, it contains all the controls used for it.
	/// </summary>
	public partial class Time : System.Web.UI.UserControl
	{
		private static ReportingService WebSvc = new ReportingService();

		#region Start
		/// <summary>
		/// Each event is raised with Invoke directly, so the page needs a handler attached before
		/// the matching action happens, or a NullReferenceException follows.
		/// </summary>
		public event Delegates.ActionEventHandler SearchContact;
		public event Delegates.ProjectSearchHandler SearchProject;
		public event Delegates.ActionEventHandler CopyReport;
		public event Delegates.ActionEventHandler SaveReport;
		public event Delegates.ActionEventHandler ProjectSelected;
        public event Delegates.ActionEventHandler CancelReport;
		#endregion

		/// <summary>
		/// Date currently displayed in the control
		/// </summary>
		/// <remarks>Must be set by the containing page</remarks>
        public string CurrentReportDate
        {
            get
            {
                // ViewState returns null for a key never written, so reading this before the page
                // sets it throws.
                return ViewState["CurrentReportDate"].ToString();
            }
            set
            {
                ViewState["CurrentReportDate"] = value;
                //Controls are already initialized (html was generated at least once), so we can go ahead and set initial focus for the next step
                if (this.Visible == true)
                {
                    // Only a visible control re-checks the project, so a new date can drop a
                    // project or subproject that is no longer active.
                    Utility.SetFocus(this.TimeFromTextBox);
                    CheckProjectActivity();
                }
            }
        }

        /// <summary>
        /// Id of the report currently displayed in the control
        /// </summary>
        /// <remarks>Must be set by the containing page</remarks>
        /// <value>The integer Id as string</value>
        /// <returns>The integer Id as string</returns>
		public String ReportId
		{
			get
			{
				return ViewState["rid"].ToString();
			}

			set
			{
				// The value is stored before FillFields runs, because FillFields compares ReportId
				// with the id; from this setter they always match, so the stored times are loaded.
				ViewState.Add("rid", value);
				FillFields(value);
			}
		}

        /// <summary>
        /// Contactperson currently displayed in the control
        /// </summary>
        /// <remarks>Must be set by the containing page</remarks>
        /// <value>The integer Id as string</value>
        /// <returns>The integer Id as string</returns>
        public string CU_Contact
        {
            get
            {
                return ViewState["contactid"].ToString();
            }
            set
            {
                ViewState["contactid"] = value;
                //Controls are already initialized (html was generated at least once), so we can go ahead and set initial focus for the next step
                Utility.SetFocus(this.TimeFromTextBox);
            }
        }


        #region Data checker and getter / setter methods
        /// <summary>
        /// Called by: CurrentReportDate
        /// </summary>
        /// <remarks>Checks if the project is still active</remarks>
        private void CheckProjectActivity()
		{
			// An empty hidden field means no project is chosen, so there is nothing to check.
			if (ProjectSuggestionBox.HiddenField.Value != "")
			{
				if (Project.IsActive(ProjectSuggestionBox.HiddenField.Value) == false)
				{
					//first empty both the text box and the hiddenfield, since even the textbox might contain incorrect data
					ProjectSuggestionBox.HiddenField.Value = ProjectSuggestionBox.TextBox.Text = "";

					SubProjectDropDown.Items.Clear();
				}
				else
				{
					//check if the default subproject is still active on the project in question
					//if it is not, set the dropdown to the first entry which is the standard project
					if (SubProjectDropDown.SelectedValue != null && SubProjectDropDown.SelectedValue != "" && SubProject.IsActive(SubProjectDropDown.SelectedValue) == false)
					{
						// Refilling with the project's active subprojects removes the inactive
						// selection from the list.
						SubProject.FillActiveSubProjectDropDown(ref SubProjectDropDown, ProjectSuggestionBox.HiddenField.Value);
					}
				}
			}
		}

		/// <summary>
		/// Fills the company box from the contact, then asks GetSingleProject for that contact; a
		/// non-empty result holds the project id at index 0 and its name at index 1.
		/// </summary>
		public void SetContact(string contactid)
		{
            Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact(contactid);
            CompanySuggestionBox.HiddenField.Value = contact.ContactID;
            CompanySuggestionBox.TextBox.Text = contact.Company;
			
			//get single project of company
			object[] project = company.GetSingleProject(contactid);

			if (project.Length > 0)
			{
				//single project for company -> set project name textfield
				ProjectSuggestionBox.TextBox.Text = project[1].ToString();
				ProjectSuggestionBox.HiddenField.Value = project[0].ToString();

				UpdateSubProjectDropDown(null);
				UpdateServiceDropDown(null);

				//shift focus to subproject dropdown
				Utility.SetFocus(SubProjectDropDown);

				// The page is told the project id; the sender is passed as null.
				ProjectSelected.Invoke(null, project[0]);
			}
			else
			{
				ProjectSuggestionBox.HiddenField.Value = "";
				ProjectSuggestionBox.TextBox.Text = "";

				Utility.SetFocus(ProjectSuggestionBox.TextBox);
				UpdateSubProjectDropDown(null);
			}
		}

		/// <summary>
		/// The project box and ProjectSelected both get MainProjectID from the loaded project, not
		/// the pid argument.
		/// </summary>
		public void SetProject(string pid)
		{
			Project project = new Project(pid);

			ProjectSuggestionBox.HiddenField.Value = project.MainProjectID.ToString();
			ProjectSuggestionBox.TextBox.Text = project.ProjectName;
			CompanySuggestionBox.HiddenField.Value = project.CompanyID.ToString();
			CompanySuggestionBox.TextBox.Text = project.CompanyName;

			UpdateSubProjectDropDown(null);
			UpdateServiceDropDown(null);

			Utility.SetFocus(this.SubProjectDropDown);

			this.ProjectSelected.Invoke(null, project.MainProjectID);
		}
		#endregion


		#region WebControl event handlers
		protected void Page_Load(object sender, System.EventArgs e)
		{
            // A failure reading the UI language is swallowed and leaves MaskLanguage unchanged.
            try
            {
                this.MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch 
            {
            }

            // Built on every request, before the IsPostBack check, so CULabelling is set whenever
            // a handler runs.
            this.CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

            if (!IsPostBack)
			{
                // Writing an empty id puts the key into ViewState so later reads of ReportId do
                // not fail; FillFields does nothing for an empty id.
                ReportId = "";
                this.Labelling();
                Utility.SetFocus(this.TimeFromTextBox);

                // The literals receive the client ids ASP.NET generates for the three time boxes,
                // so the rendered page can refer to them.
                this.fromLiteral.Text = this.TimeFromTextBox.ClientID;
                this.toLiteral.Text = this.TimeToTextBox.ClientID;
                this.durationLiteral.Text = this.TotalTimeTextBox.ClientID;

                // Both time boxes call the client function validatetime when they lose focus.
                this.TimeFromTextBox.Attributes.Add("onblur", "validatetime(this)");
                this.TimeToTextBox.Attributes.Add("onblur", "validatetime(this)");

                //register textcounter on report textbox
                this.ReportTextBox.Attributes["onkeydown"] =
                    this.ReportTextBox.Attributes["onchange"] =
                    this.ReportTextBox.Attributes["onkeypress"] =
                    this.ReportTextBox.Attributes["onkeyup"] = string.Format("TextCounter('{0}','{1}',{2})", this.ReportTextBox.ClientID, this.TextCounterSpan.ClientID, this.TextCounterSpan.Attributes["DefaultText"]);
				
                // With no project chosen yet, only the profitability and status lists get items
                // here.
                this.InitDDL();

                //register partial postback hide and visible events
                this.CompanySuggestionBox.OnShowing = this.ProjectSuggestionBox.OnShowing = "function(){hidedropdowns('" + this.TimePanel.ClientID + "', 'hidden');}";
                // The same script pair serves both boxes: showing a suggestion list hides the
                // dropdowns inside TimePanel, and hiding it makes them visible again.
                this.CompanySuggestionBox.OnHiding = this.ProjectSuggestionBox.OnHiding = "function(){hidedropdowns('" + this.TimePanel.ClientID + "', 'visible');}";
            }
		}

        private void Labelling()
        {
            this.SaveButton.Text = this.CULabelling.getString("SaveButton");
            this.CancelButton.Text = this.CULabelling.getString("CancelButton");
            this.CompanySearchButton.AlternateText = this.CULabelling.getString("KundeSuchenLabel");
            this.ProjectSearchButton.AlternateText = this.CULabelling.getString("ProjektSuchenLabel");
        }

		/// <summary>
		/// Called by: ReportId.Set, Page_Load
		/// </summary>
		/// <remarks>Prepare the control, create data objects, fill fields getter / setter pairs</remarks>
		public void FillFields(String id)
		{
			// Both an empty id and "0" mean no stored report, so the form is left as it is.
			if (id != "" && id != "0")
			{
				Report report = new Report(id);

				// Called with an id other than ReportId, everything else is taken from that report
				// but the times are cleared for new input.
				if (ReportId.Equals(id))
				{
					TimeFromTextBox.Text = report.Startdate.ToString("HH:mm");
					TimeToTextBox.Text = report.Enddate.ToString("HH:mm");
					// The total is derived from the two HH:mm strings just written.
					TotalTimeTextBox.Text = Utility.ValidateDuration(TimeFromTextBox.Text, TimeToTextBox.Text);
				}
				else
				{
					TimeFromTextBox.Text = "";
					TimeToTextBox.Text = "";
					TotalTimeTextBox.Text = "";
					Utility.SetFocus(TimeFromTextBox);
				}

				CompanySuggestionBox.HiddenField.Value = report.KundeID.ToString();
				CompanySuggestionBox.TextBox.Text = report.Company;

				ProjectSuggestionBox.HiddenField.Value = report.ProjectID.ToString();
				ProjectSuggestionBox.TextBox.Text = report.Project;

				// InitDDL runs after the project hidden field is set, so the subproject and
				// service lists belong to this report's project; its status selection is
				// overwritten further down.
				InitDDL();

				// The status list is rebuilt with a flag that is true only while the stored state
				// id is below 2.
				Report.FillReportStatusDropDown(ref StatusDropDown, (report.ReportStateID < 2));

				Service service = new Service(report.ServiceID);
				ServiceType serviceType = new ServiceType(service.ServiceTypeID);
				//services are added to the dropdown when the project (and thus subproject) is known in advance. However, the service must be added seperately
				// A subproject that is no longer active falls back to the first entry, the standard project.
				Utility.SetDropDownSelection(ref SubProjectDropDown, report.SubProjectID.ToString(), 0);
				// The service type text is passed along so a service missing from the list can
				// still be created and selected.
				Utility.SetDropDownSelectionCreate(ref ServiceDropDown, report.ServiceID.ToString(), serviceType.Text);
				ProfitableDropDown.SelectedValue = report.Profitable.ToString();
				
				// ReportId is tested here, not id: only a held report keeps its stored state,
				// otherwise the second status entry is selected.
				if (ReportId != "" && ReportId != "0")
				{
						StatusDropDown.SelectedValue = report.ReportStateID.ToString();
				}
				else
				{
						StatusDropDown.SelectedIndex = 1;
				}
	
				RateTextBox.Text = report.Rate.ToString("#,##0.00");
				ReportTextBox.Text = report.ReportText;
				// Shows the characters left of 200; a 150-character text gives 50.
				TextCounterSpan.Text = (200 - report.ReportText.Length).ToString();
				
				
				// Only a held report with a state id above 1 is locked; a new entry or a state of
				// 1 stays editable.
				DisableControls((ReportId != "" && ReportId != "0" && report.ReportStateID > 1));

				Utility.SetFocus(this.TimeFromTextBox);
			}
		}

		/// <summary>
		/// Both branches touch the same ten input controls; TotalTimeTextBox and the buttons are
		/// not changed.
		/// </summary>
		private void DisableControls(bool disable)
		{
			if (disable)
			{
				//disable the input controls
				Utility.DisableControl(TimeFromTextBox);
				Utility.DisableControl(TimeToTextBox);
				Utility.DisableControl(CompanySuggestionBox.TextBox);
				Utility.DisableControl(ProjectSuggestionBox.TextBox);
				Utility.DisableControl(SubProjectDropDown);
				Utility.DisableControl(ProfitableDropDown);
				Utility.DisableControl(StatusDropDown);
				Utility.DisableControl(RateTextBox);
				Utility.DisableControl(ReportTextBox);
				Utility.DisableControl(ServiceDropDown);
			}
			else
			{
				Utility.EnableControl(TimeFromTextBox);
				Utility.EnableControl(TimeToTextBox);
				Utility.EnableControl(CompanySuggestionBox.TextBox);
				Utility.EnableControl(ProjectSuggestionBox.TextBox);
				Utility.EnableControl(SubProjectDropDown);
				Utility.EnableControl(ProfitableDropDown);
				Utility.EnableControl(StatusDropDown);
				Utility.EnableControl(RateTextBox);
				Utility.EnableControl(ReportTextBox);
				Utility.EnableControl(ServiceDropDown);
			}
		}

		/// <summary>
		/// Subproject and service lists need a project id and stay empty without one, while
		/// profitability and status are always refilled.
		/// </summary>
		private void InitDDL()
		{
			SubProjectDropDown.Items.Clear();
			ServiceDropDown.Items.Clear();
			ProfitableDropDown.Items.Clear();

			StatusDropDown.Items.Clear();

			if (ProjectSuggestionBox.HiddenField.Value != "")
			{
				SubProject.FillActiveSubProjectDropDown(ref SubProjectDropDown, ProjectSuggestionBox.HiddenField.Value);
				Project.FillActiveServiceDropDown(ref ServiceDropDown, ProjectSuggestionBox.HiddenField.Value);
			}

			Report.FillReportProfitabilityDropDown(ref ProfitableDropDown);
			
			Report.FillReportStatusDropDown(ref StatusDropDown, true);

			// Selects the second status entry, so the status list needs at least two items or
			// setting the index throws.
			StatusDropDown.SelectedIndex = 1;
		}

		public void ResetControls()
		{
			// The start time is prefilled from GetLatestReportTime for the current date and
			// contact, so CurrentReportDate and CU_Contact must be set before this runs.
			TimeFromTextBox.Text = Report.GetLatestReportTime(CurrentReportDate, this.CU_Contact);
			TimeToTextBox.Text = string.Empty;
			TotalTimeTextBox.Text = string.Empty;

			CompanySuggestionBox.SelectedValue = string.Empty;

			ProjectSuggestionBox.SelectedValue = string.Empty;

			SubProjectDropDown.Items.Clear();
			ServiceDropDown.Items.Clear();
			ProfitableDropDown.SelectedIndex = 0;

			StatusDropDown.SelectedIndex = 1;

			TextCounterSpan.Text = TextCounterSpan.Attributes["DefaultText"];

			Report.FillReportStatusDropDown(ref StatusDropDown, true);

			ReportTextBox.Text = string.Empty;

			// Clearing ReportId makes the next save an insert and goes through FillFields, which
			// ignores the empty id.
			ReportId = "";
			DisableControls(false);

			this.ValidateControls();

			// Focus goes to the end time, since the start time is already prefilled.
			Utility.SetFocus(TimeToTextBox);
		}

		protected void ValidateControls()
		{
			// ReportPanel is looked up on the page, not in this control; the page must contain it,
			// and only its direct children are marked valid.
			foreach (System.Web.UI.Control ctrl in Page.FindControl("ReportPanel").Controls)
			{
				Utility.ValidateControl(ctrl);
			}

			Utility.ValidateControl(CompanySuggestionBox.Label);
			Utility.ValidateControl(CompanySuggestionBox.TextBox);

			Utility.ValidateControl(ProjectSuggestionBox.Label);
			Utility.ValidateControl(ProjectSuggestionBox.TextBox);
		}

		
		/// <summary>
		/// A non-null argument selects the first service, whatever the argument's value.
		/// </summary>
		protected void UpdateServiceDropDown(object SelectedValue)
		{
			Project.FillActiveServiceDropDown(ref ServiceDropDown, ProjectSuggestionBox.SelectedValue);

			if (SelectedValue != null)
			{
				ServiceDropDown.SelectedIndex = 0;
			}
		}

		protected void UpdateProfitableDropDown()
		{
			Report.FillReportProfitabilityDropDown(ref ProfitableDropDown);
		}

		protected void UpdateStatusDropDown()
		{
			Report.FillReportStatusDropDown(ref StatusDropDown, false);

			// Setting SelectedValue to a value the list lacks throws, so the catch keeps the
			// list's own selection in that case.
			try
			{
				StatusDropDown.SelectedValue = "1";
			}
			catch
			{
			}
		}

		protected void UpdateSubProjectDropDown(object SelectedValue)
		{
			// Subprojects are filled for the current report date, so the list depends on the day.
			SubProject.FillSubProjectDropDown(ref SubProjectDropDown, ProjectSuggestionBox.SelectedValue, this.CurrentReportDate);

			Report.GetDefaultService(DB.ToInt32(ProjectSuggestionBox.HiddenField.Value), DB.ToInt32(SubProjectDropDown.SelectedValue));

			// Defaults are looked up for the project and the subproject selected right after the
			// refill, before any SelectedValue argument is applied.
			int profId = Report.GetDefaultProfitability(DB.ToInt32(ProjectSuggestionBox.HiddenField.Value), DB.ToInt32(SubProjectDropDown.SelectedValue));

			// Any id from -1 upward is treated as a found default; -1 falls back to the second
			// entry.
			if (profId > -1)
			{
				Utility.SetDropDownSelection(ref ProfitableDropDown, profId.ToString(), 1);
			}
			else
			{
				ProfitableDropDown.SelectedIndex = 1;
			}

			if (SelectedValue != null)
			{
				SubProjectDropDown.SelectedValue = SelectedValue.ToString();
			}
		}

        /// <summary>
        /// Shared handler for both suggestion boxes: sender tells which box changed and value
        /// carries the chosen id. A company choice clears the project, limits the project box to
        /// that company and fills the single project when there is one; a project choice fills its
        /// company. Both paths end by recomputing the duration.
        /// </summary>
        protected void SuggestionBox_TextChanged(object sender, object value)
		{
			if (sender.Equals(CompanySuggestionBox))
			{
				// The chosen company is kept in the session under reportSelectedCompany; a project
				// choice below overwrites it with that project's company.
				Session["reportSelectedCompany"] = value;
				ProjectSuggestionBox.HiddenField.Value = ProjectSuggestionBox.TextBox.Text = string.Empty;
				ProjectSuggestionBox.CompanyId = CompanySuggestionBox.HiddenField.Value;

				int hiddenfieldValue = DB.ToInt32(value);

				//get single project of company
                string[] project = company.GetSingleProject(hiddenfieldValue.ToString());

				if (project.Length > 0)
				{
					//single project for company -> set project name textfield
					ProjectSuggestionBox.TextBox.Text = project[1].ToString();
					ProjectSuggestionBox.HiddenField.Value = project[0].ToString();

					UpdateSubProjectDropDown(null);
					UpdateServiceDropDown(null);

					//shift focus to subproject dropdown
					Utility.SetFocus(SubProjectDropDown);

					
					ProjectSelected.Invoke(null, project[0]);
				}
				else
				{
					Utility.SetFocus(ProjectSuggestionBox.TextBox);
					UpdateSubProjectDropDown(null);
				}
			}
			else if (sender.Equals(ProjectSuggestionBox))
			{
				// An id that converts to 0 raises ProjectSelected with "0" and leaves the company
				// box unchanged.
				if (DB.ToInt32(value) != 0)
				{
					Project p	= new Project(value);
					CompanySuggestionBox.TextBox.Text		= p.CompanyName;
					CompanySuggestionBox.HiddenField.Value	= p.CompanyID.ToString();
					Session["reportSelectedCompany"] = p.CompanyID;
					ProjectSelected.Invoke(null, p.MainProjectID);
				}
				else
				{
					ProjectSelected.Invoke(null, "0");
				}

				UpdateSubProjectDropDown(null);
				UpdateServiceDropDown(null);
				//shift focus to subproject dropdown
				Utility.SetFocus(SubProjectDropDown);
			}

			// Any result other than "0" counts as a valid span and is shown; "0" clears the total
			// and marks both time boxes invalid.
			if (Utility.ValidateDuration(TimeFromTextBox.Text, TimeToTextBox.Text) != "0")
			{
				TotalTimeTextBox.Text = Utility.ValidateDuration(TimeFromTextBox.Text, TimeToTextBox.Text);
				Utility.ValidateControl(TimeFromTextBox);
				Utility.ValidateControl(TimeToTextBox);
			}
			else
			{
				TotalTimeTextBox.Text = "";
				Utility.InvalidateControl(TimeFromTextBox);
				Utility.InvalidateControl(TimeToTextBox);
			}
		}

		protected void ServiceDropDown_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// The rate is cleared first, so with no selected service it stays empty.
			RateTextBox.Text = string.Empty;
			if (ServiceDropDown.SelectedItem != null)
			{
				RateTextBox.Text = new Service(ServiceDropDown.SelectedValue).Rate.ToString();
			}

			Utility.SetFocus(ProfitableDropDown);
		}

		protected void SaveButton_Click(object sender, System.EventArgs e)
		{
			//replacement for validation in partial postback
			Page.Validate("RVG");

			if (Page.IsValid)
			{
				// A held id updates that report, otherwise a new one is inserted; both join the
				// report date and a time box with a space, e.g. the date, then " 08:30", and
				// record the current time and the logged-in contact.
				if (ReportId != "" && ReportId != "0")
				{
                    Report.Update(ReportId,
									this.CU_Contact,
                                    CurrentReportDate + " " + TimeFromTextBox.Text,
                                    CurrentReportDate + " " + TimeToTextBox.Text,
									StatusDropDown.SelectedValue,
									ReportTextBox.Text,
									CompanySuggestionBox.HiddenField.Value,
									ProjectSuggestionBox.HiddenField.Value,
									SubProjectDropDown.SelectedValue,
									ServiceDropDown.SelectedValue,
									ProfitableDropDown.SelectedValue,
                                    DateTime.Now,
                                    Renmenex.ContentUpdate.Identity.ContactId);
				}
				else
				{
                    Report.Insert(this.CU_Contact,
									CurrentReportDate + " " + TimeFromTextBox.Text,
									CurrentReportDate + " " + TimeToTextBox.Text,
									StatusDropDown.SelectedValue,
									ReportTextBox.Text,
									CompanySuggestionBox.HiddenField.Value,
									ProjectSuggestionBox.HiddenField.Value,
									SubProjectDropDown.SelectedValue,
									ServiceDropDown.SelectedValue,
									ProfitableDropDown.SelectedValue,
                                    DateTime.Now,
                                    Renmenex.ContentUpdate.Identity.ContactId);
				}

				// The form is reset before SaveReport is raised, so the page's handler sees an
				// empty form with ReportId cleared.
				ResetControls();

				this.SaveReport.Invoke(null, null);
			}
		}

        protected void CancelButton_Click(object sender, EventArgs e)
        {
            this.ResetControls();
            // As with saving, the form is cleared before the page is notified.
            this.CancelReport.Invoke(null, null);
        }

		protected void CompanySearchButton_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			// The search is raised with "1" as sender and the typed company text.
			this.SearchContact.Invoke("1", CompanySuggestionBox.TextBox.Text);
		}


		protected void ProjectSearchButton_Click(object sender, System.Web.UI.ImageClickEventArgs e)
		{
			// Passes the typed project text together with the company id from the hidden field.
			this.SearchProject.Invoke("1", ProjectSuggestionBox.TextBox.Text, CompanySuggestionBox.HiddenField.Value);
		}

		protected void SubProjectDropDown_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			// Applies the defaults for the newly chosen subproject: a service id of -1 leaves the
			// service selection as it is, while a missing profitability falls back to the second
			// entry.
			int serviceId = Report.GetDefaultService(DB.ToInt32(ProjectSuggestionBox.HiddenField.Value), DB.ToInt32(SubProjectDropDown.SelectedValue));
			int profId = Report.GetDefaultProfitability(DB.ToInt32(ProjectSuggestionBox.HiddenField.Value), DB.ToInt32(SubProjectDropDown.SelectedValue));

			if (serviceId > -1)
			{
				Utility.SetDropDownSelection(ref ServiceDropDown, serviceId.ToString(), 0);
			}

			if (profId > -1)
			{
				Utility.SetDropDownSelection(ref ProfitableDropDown, profId.ToString(), 1);
			}
			else
			{
				ProfitableDropDown.SelectedIndex = 1;
			}
			Utility.SetFocus(ServiceDropDown);
		}

		#endregion
	}
}
