/*
 * Drives a time and expense entry page: a date box and seven weekday links pick the report day, a
 * dropdown picks whose entries are shown, and two tabs switch three MultiViews between time and
 * expense views. Page_Load sets defaults on the first request. BindWeekToLinks labels the week and
 * selects the day through DayLink_Click, and each change copies the chosen date and contact into
 * the embedded entry forms and overview grids. The remaining handlers react to events from the
 * embedded controls (search, copy, edit, save): they switch views, set project or customer ids on
 * the right-hand grids and refresh only the affected UpdatePanels. The text of the date box is the
 * shared state from which the day highlight and every form's report date are read.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using Renmenex.Labelling;
using System.Threading;

namespace Renmenex.Reporting.UI
{
    public class Leistungserfassung : Page
    {
        /// <summary>
        /// ASP.NET binds these protected fields to the markup controls with the same ID, so
        /// renaming a field means renaming the control in the markup too.
        /// </summary>
        protected HtmlGenericControl leistungserfassung;
        protected HtmlForm formReport;
        protected AjaxControlToolkit.ToolkitScriptManager ScriptManager1;
        protected HtmlGenericControl Title;
        protected Panel ReportPanel;
        protected Label Label1;
        protected DropDownList ResponsibleDropDown;
        protected Label Label12;
        protected TextBox DateTextBox;
        protected ImageButton CalendarButton;
        protected AjaxControlToolkit.CalendarExtender DateExtender;
        /// <summary>
        /// Holds the list items whose last child is a LinkButton with its weekday number (1 for
        /// Monday to 7 for Sunday) in CommandName and its date in CommandArgument.
        /// </summary>
        protected HtmlGenericControl weekdaylist;
        protected HtmlGenericControl MondayLI;
        protected LinkButton MondayLink;
        protected HtmlGenericControl TuesdayLI;
        protected LinkButton TuesdayLink;
        protected HtmlGenericControl WednesdayLI;
        protected LinkButton WednesdayLink;
        protected HtmlGenericControl ThursdayLI;
        protected LinkButton ThursdayLink;
        protected HtmlGenericControl FridayLI;
        protected LinkButton FridayLink;
        protected HtmlGenericControl SaturdayLI;
        protected LinkButton SaturdayLink;
        protected HtmlGenericControl SundayLI;
        protected LinkButton SundayLink;
        protected UpdatePanel TabPanel;
        protected HtmlGenericControl TimeTab;
        protected LinkButton TimeLink;
        protected HtmlGenericControl ExpenseTab;
        protected LinkButton ExpenseLink;
        protected UpdatePanel leftContent;
        /// <summary>
        /// Index 0 is the time form, 1 the expense form, 2 the company search and 3 the project
        /// search; RightView and BottomMultiView use 0 for time and 1 for expenses.
        /// </summary>
        protected MultiView LeftMultiView;
        protected View TimeView;
        protected Time Timeform;
        protected View ExpenseView;
        protected Expenses Expenseform;
        protected View SearchView;
        protected Renmenex.Reporting.UI.tool.Reporting.controls.CompanySearch searchdialog;
        protected View ProjectSearchView;
        protected Renmenex.Reporting.UI.tool.Reporting.controls.ProjectSearch PSForm;
        protected UpdatePanel RightPanel;
        protected MultiView RightView;
        protected View SubprojectGridView;
        protected Renmenex.Reporting.UI.tool.Reporting.controls.SubProjectGrid subp;
        protected View SpesenProProjektView;
        protected Renmenex.Reporting.UI.tool.Reporting.controls.SpesenProProjekt SpesenProProjekt1;
        protected UpdatePanel BottomPanel;
        protected MultiView BottomMultiView;
        protected View ReportView;
        protected Renmenex.Reporting.UI.tool.Reporting.controls.Tagesuebersicht Tagesuebersicht;
        protected View SpesenView;
        protected Renmenex.Reporting.UI.tool.Reporting.controls.ExpenseOverview Spesenuebersicht1;
        protected System.Web.UI.Timer refreshtimer;
        protected UpdatePanel timerpanel;
        protected Label timelabel;
        protected Renmenex.Labelling.Labelling CULabelling;
        /// <summary>
        /// Stays at its default of 0 when the identity lookup in Page_Load throws.
        /// </summary>
        protected int MaskLanguage;

        protected void Page_Load(object sender, EventArgs e)
        {
            try
            {
                // Any exception is swallowed so the page still renders, with labels then built for
                // language id 0.
                MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            }
            catch
            {
            }
            CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

            if (!IsPostBack)
            {
                timelabel.Attributes.Add("style", "display:none");
                leistungserfassung.Attributes.Add("class", "timeReport");
                TimeTab.Attributes.Add("class", "active tab");
                ExpenseTab.Attributes.Add("class", "tab");
                this.Labelling();
                DateTextBox.Text = DateTime.Now.ToString("dd.MM.yyyy");
                // Selects today's link through DayLink_Click, which stores reportStartDate in the
                // session and rewrites the date box with ToShortDateString, replacing the
                // dd.MM.yyyy text set just above.
                BindWeekToLinks(DateTime.Now);
                InitResponsibles();

                Timeform.CurrentReportDate = DateTextBox.Text;
                Tagesuebersicht.CurrentReportDate = DateTextBox.Text;
                // SelectedValue is only available once InitResponsibles has filled the dropdown;
                // all four controls get the same contact id.
                Tagesuebersicht.CU_Contact = Timeform.CU_Contact = Expenseform.CU_Contact = Spesenuebersicht1.CU_Contact = ResponsibleDropDown.SelectedValue;
                Expenseform.CurrentReportDate = DateTextBox.Text;
                Spesenuebersicht1.CurrentReportDate = DateTextBox.Text;
                Tagesuebersicht.Labelling();
                SetActiveDateClass();
            }
        }

        /// <summary>
        /// Team leaders get the full contact list with their own id preselected; everyone else gets
        /// a single item with their own name and id, so the dropdown always has a selection.
        /// </summary>
        private void InitResponsibles()
        {
            if (Utility.IsTeamLeader(Utility.GetIntranetUser(this.Page)))
            {
                CU_Contact.FillCU_ContactDropDown(ref ResponsibleDropDown, null);
                Utility.SetDropDownSelection(ref ResponsibleDropDown, Utility.GetIntranetUserID(Utility.GetIntranetUser(this.Page)).ToString(), 0);
            }
            else
            {
                ResponsibleDropDown.Items.Add(new ListItem(Utility.GetIntranetUser(this.Page), Utility.GetIntranetUserID(Utility.GetIntranetUser(this.Page)).ToString()));
                ResponsibleDropDown.SelectedIndex = 0;
            }
        }

        /// <summary>
        /// Clears the CssClass of the other LinkButtons that are direct children of weekdaylist,
        /// marks the clicked one, then copies its CommandArgument date into the session, the date
        /// box and all four child controls. A null sender skips everything.
        /// </summary>
        protected void DayLink_Click(object sender, EventArgs e)
        {
            if (sender != null)
            {
                foreach (System.Web.UI.Control ctr in weekdaylist.Controls)
                {
                    if (typeof(LinkButton).IsAssignableFrom(ctr.GetType()) && !ctr.Equals(sender))
                    {
                        ((LinkButton)ctr).CssClass = string.Empty;
                    }
                }

                LinkButton day = (LinkButton)sender;
                day.CssClass = "selectedday";
                Session["reportStartDate"] = DB.ToDateTime(day.CommandArgument);
                DateTextBox.Text = DB.ToDateTime(day.CommandArgument).ToShortDateString();
                Timeform.CurrentReportDate = DateTextBox.Text;
                Tagesuebersicht.CurrentReportDate = DateTextBox.Text;
                Expenseform.CurrentReportDate = DateTextBox.Text;
                Spesenuebersicht1.CurrentReportDate = DateTextBox.Text;
                // TimeTab's class is "active tab" or "tab", as set by Page_Load and Tab_Click, so
                // it tells which report class the page wrapper needs.
                if (TimeTab.Attributes["class"].Contains("active"))
                {
                    leistungserfassung.Attributes.Add("class", "timeReport");
                }
                else
                {
                    leistungserfassung.Attributes.Add("class", "expenseReport");
                }                
                SetActiveDateClass();
                // Only the left panel is redrawn here; the bottom overview takes its new date
                // without a refresh of its own panel.
                leftContent.Update();
            }
        }

        /// <summary>
        /// Resets all seven list items to "weekDay", then appends " active" to the one matching the
        /// weekday of the date box.
        /// </summary>
        private void SetActiveDateClass()
        {
            MondayLI.Attributes["class"] = "weekDay";
            TuesdayLI.Attributes["class"] = "weekDay";
            WednesdayLI.Attributes["class"] = "weekDay";
            ThursdayLI.Attributes["class"] = "weekDay";
            FridayLI.Attributes["class"] = "weekDay";
            SaturdayLI.Attributes["class"] = "weekDay";
            SundayLI.Attributes["class"] = "weekDay";

            DateTime active = DateTime.Now;
            // On a parse failure TryParse sets active to DateTime.MinValue, which is a Monday, so
            // unreadable text highlights Monday rather than today.
            DateTime.TryParse(DateTextBox.Text, out active);

            switch (active.DayOfWeek)
            {
                case DayOfWeek.Monday:
                    MondayLI.Attributes["class"] = MondayLI.Attributes["class"] + " active";
                    break;
                case DayOfWeek.Tuesday:
                    TuesdayLI.Attributes["class"] = TuesdayLI.Attributes["class"] + " active";
                    break;
                case DayOfWeek.Wednesday:
                    WednesdayLI.Attributes["class"] = WednesdayLI.Attributes["class"] + " active";
                    break;
                case DayOfWeek.Thursday:
                    ThursdayLI.Attributes["class"] = ThursdayLI.Attributes["class"] + " active";
                    break;
                case DayOfWeek.Friday:
                    FridayLI.Attributes["class"] = FridayLI.Attributes["class"] + " active";
                    break;
                case DayOfWeek.Saturday:
                    SaturdayLI.Attributes["class"] = SaturdayLI.Attributes["class"] + " active";
                    break;
                case DayOfWeek.Sunday:
                    SundayLI.Attributes["class"] = SundayLI.Attributes["class"] + " active";
                    break;
                default:
                    break;
            }

        }

        /// <summary>
        /// Switches between the time and expense tabs; all three MultiViews move together to index
        /// 0 or 1.
        /// </summary>
        protected void Tab_Click(object sender, EventArgs e)
        {
            // Clear removes every attribute on both tabs, not only class, before the class is
            // added back.
            TimeTab.Attributes.Clear();
            ExpenseTab.Attributes.Clear();

            if (sender.Equals(TimeLink))
            {
                TimeTab.Attributes.Add("class", "active tab");
                ExpenseTab.Attributes.Add("class", "tab");
                // The class name travels as a data item for leistungserfassung in the async
                // response instead of being set on the element server side.
                ScriptManager1.RegisterDataItem(leistungserfassung, "timeReport");
                Timeform.CurrentReportDate = DateTextBox.Text;
                BottomMultiView.ActiveViewIndex = 0;
                RightView.ActiveViewIndex = 0;
                LeftMultiView.ActiveViewIndex = 0;
            }

            // A sender that is neither link leaves both tabs without a class and the views
            // unchanged, but the panels are still redrawn.
            if (sender.Equals(ExpenseLink))
            {
                Expenseform.CurrentReportDate = DateTextBox.Text;
                Spesenuebersicht1.CurrentReportDate = DateTextBox.Text;
                ExpenseTab.Attributes.Add("class", "active tab");
                ScriptManager1.RegisterDataItem(leistungserfassung, "expenseReport");
                TimeTab.Attributes.Add("class", "tab");
                BottomMultiView.ActiveViewIndex = 1;
                RightView.ActiveViewIndex = 1;
                LeftMultiView.ActiveViewIndex = 1;
            }
            leftContent.Update();
            BottomPanel.Update();
        }

        /// <summary>
        /// Fills the tab, title and calendar texts from CULabelling in the language chosen in
        /// Page_Load; it runs only on the first request.
        /// </summary>
        private void Labelling()
        {
            this.TimeLink.Text = CULabelling.getString("ZeitErfassenLabel");
            this.ExpenseLink.Text = CULabelling.getString("SpesenErfassenLabel");
            this.Title.InnerText = CULabelling.getString("LeistungsErfassungLabel");
            this.CalendarButton.AlternateText = CULabelling.getString("CalendarButton");
        }

        /// <summary>
        /// The stringified sender becomes the dialog's Source; SearchResultSelected and
        /// CloseSearchDialog compare it with "1" to choose the time form over the expense form.
        /// </summary>
        protected void SearchContact(object sender, object e)
        {
            searchdialog.Source = sender.ToString();
            searchdialog.InitialValue = e.ToString();
            LeftMultiView.ActiveViewIndex = 2;
            leftContent.Update();
        }

        /// <summary>
        /// Clears the project id on the subproject grid and redraws only the right panel; the left
        /// form is left as it is.
        /// </summary>
        protected void CancelReport(object sender, object e)
        {
            subp.ProjectId = "";
            RightPanel.Update();
        }

        /// <summary>
        /// Like SearchContact, but it also passes the company id and restricts the search with
        /// OnlyActive "1" before showing view 3.
        /// </summary>
        protected void SearchProject(object sender, object e, object companyId)
        {
            PSForm.Source = sender.ToString();
            PSForm.CompanyId = companyId.ToString();
            PSForm.InitialValue = e.ToString();
            PSForm.OnlyActive = "1";
            LeftMultiView.ActiveViewIndex = 3;
            leftContent.Update();
        }

        /// <summary>
        /// A source of "1" returns the chosen contact to the time form (view 0); any other value
        /// returns it to the expense form (view 1).
        /// </summary>
        protected void SearchResultSelected(object sender, object e)
        {
            if (sender.ToString() == "1")
            {
                Timeform.SetContact(e.ToString());
                LeftMultiView.ActiveViewIndex = 0;
                leftContent.Update();
            }
            else
            {
                Expenseform.SetContact(e.ToString());
                LeftMultiView.ActiveViewIndex = 1;
                leftContent.Update();
            }
        }

        /// <summary>
        /// Both handlers only redraw leftContent, so that changes made by the raising control reach
        /// the browser after the partial postback.
        /// </summary>
        protected void ShowSimpleSearch(object sender, object e)
        {
            leftContent.Update();
        }

        protected void ShowDetailSearch(object sender, object e)
        {
            leftContent.Update();
        }

        protected void CloseSearchDialog(object sender, object e)
        {
            if (sender.ToString() == "1")
            {
                LeftMultiView.ActiveViewIndex = 0;
                leftContent.Update();
            }
            else
            {
                LeftMultiView.ActiveViewIndex = 1;
                leftContent.Update();
            }
        }

        /// <summary>
        /// Gives every weekday link the date of its day in the Monday-to-Sunday week that contains
        /// date, then selects the link for date itself.
        /// </summary>
        protected void BindWeekToLinks(DateTime date)
        {
            int calendarday = (int)date.DayOfWeek;
            // DayOfWeek counts Sunday as 0; mapping it to 7 keeps Sunday at the end of the week
            // instead of at the start of the next one.
            if (calendarday == 0)
                calendarday = 7;
            // Example: for a Wednesday calendarday is 3, so link 1 gets date minus 2 days
            // (Monday), link 7 gets date plus 4 days (Sunday), and link 3 is selected.
            for (int i = 1; i <= 7; i++)
            {
                foreach (System.Web.UI.Control ctr in weekdaylist.Controls)
                {
                    // check if it is the weekday ctr that we need to initialize
                    if (typeof(HtmlGenericControl).IsAssignableFrom(ctr.GetType()))
                    {

                        // Every HtmlGenericControl child of weekdaylist needs at least one child
                        // control, because the last one is taken as the link.
                        System.Web.UI.Control lnkctr = ctr.Controls[ctr.Controls.Count -1];
                        // get the linkbutton out of the list item
                        if (typeof(LinkButton).IsAssignableFrom(lnkctr.GetType()))
                        {
                            LinkButton day = (LinkButton)lnkctr;
                            if (DB.ToInt32(day.CommandName) == i)
                            {
                                // init the label and calculate the date that belongs to the link
                                DateTime dayDate = date.AddDays(i - calendarday);
                                // The day name comes from the current culture; day, month and year
                                // are two digits each.
                                day.Text = string.Format("{0:ddd, dd.MM.yy}", dayDate);
                                day.CommandArgument = dayDate.ToShortDateString();

                                // the link of the given day gets selected
                                if (i - calendarday == 0)
                                {
                                    // Because of this call, every caller of BindWeekToLinks also
                                    // rewrites the date box, the session date and the child
                                    // controls' dates.
                                    DayLink_Click(day, null);
                                }
                                // Stops scanning the list items once the link for day i has been
                                // found.
                                break;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Normalises the typed date, rebinds the week and reloads the day overview; for text that
        /// is not a date it falls back to today's week.
        /// </summary>
        protected void DateTextBox_TextChanged(object sender, EventArgs e)
        {
            string txt = Utility.ValidateDate(DateTextBox.Text);
            // ValidateDate returning "0" leaves the typed text as it is, and IsDate below then
            // decides between the two branches.
            if (txt != "0")
                DateTextBox.Text = txt;

            if (DB.IsDate(DateTextBox.Text))
            {
                Session["reportStartDate"] = DB.ToDateTime(txt);
                BindWeekToLinks(DB.ToDateTime(DateTextBox.Text));
                Timeform.CurrentReportDate = DateTextBox.Text;
                Tagesuebersicht.CurrentReportDate = DateTextBox.Text;
                // Only the day overview grid is reloaded here; the expense overview keeps its data
                // until it is refreshed elsewhere.
                Tagesuebersicht.InitGrid();
                Expenseform.CurrentReportDate = DateTextBox.Text;
                leftContent.Update();
            }
            else
            {
                // Rebinding to today selects today's link, which rewrites the date box through
                // DayLink_Click.
                BindWeekToLinks(DateTime.Now);
                SetActiveDateClass();
            }
            if (!DB.IsDate(DateTextBox.Text))
            {
                Utility.InvalidateControl(DateTextBox);
            }
        }

        protected void ResponsibleDropDown_SelectedIndexChanged(object sender, EventArgs e)
        {
            // The new contact goes to all four controls at once; the DayLink_Click call that
            // follows gets a null sender and changes nothing.
            Tagesuebersicht.CU_Contact = Timeform.CU_Contact = Expenseform.CU_Contact = Spesenuebersicht1.CU_Contact = ResponsibleDropDown.SelectedValue;
            DayLink_Click(null, null);
        }

        /// <summary>
        /// ReportId is set to "0" before the fields are filled from report e, whereas EditReport
        /// sets it to e itself; that difference is what separates copy from edit here.
        /// </summary>
        protected void CopyReport(object sender, object e)
        {
            Report r = new Report(e.ToString());
            subp.ProjectId = r.ProjectID.ToString();
            RightPanel.Update();
            Timeform.ReportId = "0";
            Timeform.FillFields(e.ToString());
            leftContent.Update();
        }

        /// <summary>
        /// For the time form, the project's subproject grid is also shown on the right; the expense
        /// branch only sets the project.
        /// </summary>
        protected void ProjectSelected(object sender, object e)
        {
            if (sender.ToString() == "1")
            {
                LeftMultiView.ActiveViewIndex = 0;
                Timeform.SetProject(e.ToString());
                leftContent.Update();
                Report r = new Report(e.ToString());
                subp.ProjectId = r.ProjectID.ToString();
                RightPanel.Update();
            }
            else
            {
                LeftMultiView.ActiveViewIndex = 1;
                Expenseform.SetProject(e.ToString());
                leftContent.Update();
            }
        }

        /// <summary>
        /// Loads the report once to find its project, so the subproject grid on the right matches
        /// the report being edited.
        /// </summary>
        protected void EditReport(object sender, object e)
        {
            Timeform.ReportId = e.ToString();
            Report r = new Report(e.ToString());
            subp.ProjectId = r.ProjectID.ToString();
            RightPanel.Update();
            leftContent.Update();
        }

        /// <summary>
        /// Reloads the day overview and clears the subproject grid, then redraws the right and
        /// bottom panels.
        /// </summary>
        protected void ReportSaved(object sender, object e)
        {
            Tagesuebersicht.InitGrid();            
            subp.ProjectId = "";
            RightPanel.Update();
            BottomPanel.Update();
        }

        protected void UpdateSubProjectGrid(object sender, object e)
        {
            subp.ProjectId = e.ToString();
            RightPanel.Update();
        }

        /// <summary>
        /// The expense's customer id drives the per-project expense list on the right, and
        /// ExpenseId puts the form into edit mode for e.
        /// </summary>
        protected void EditExpense(object sender, object e)
        {
            Renmenex.Reporting.Expenses exp = new Renmenex.Reporting.Expenses(e.ToString());
            SpesenProProjekt1.KundenId = exp.CustomerId.ToString();
            Expenseform.ExpenseId = e.ToString();
            RightPanel.Update();
            leftContent.Update();
        }

        /// <summary>
        /// ExpenseId "0" is set before FillFields, so the copied values are not tied to expense e,
        /// as with CopyReport.
        /// </summary>
        protected void CopyExpense(object sender, object e)
        {
            Expenseform.ExpenseId = "0";
            Renmenex.Reporting.Expenses exp = new Renmenex.Reporting.Expenses(e.ToString());
            SpesenProProjekt1.KundenId = exp.CustomerId.ToString();
            Expenseform.FillFields(e.ToString());
            RightPanel.Update();
            leftContent.Update();
        }

        /// <summary>
        /// Resets the customer list to id "0" and reloads the expense overview after a save.
        /// </summary>
        protected void SaveExpense(object sender, object e)
        {
            SpesenProProjekt1.KundenId = "0";
            Spesenuebersicht1.InitGrid();            
            BottomPanel.Update();
            RightPanel.Update();
        }

        protected void UpdateExpenseList(object sender, object e)
        {
            SpesenProProjekt1.KundenId = e.ToString();
            RightPanel.Update();
        }

        /// <summary>
        /// Writes the server time into timelabel on every timer tick; Page_Load hides that label
        /// with display:none.
        /// </summary>
        protected void RefreshTimer(object sender, EventArgs e)
        {
            timelabel.Text = DateTime.Now.ToString("dd.MM.yyyy HH:mm:ss");
        }
    }
}
