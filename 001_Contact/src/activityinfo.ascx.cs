/*
 * Shows a contact's activities in an editable grid with inline add, edit, delete and follow-up.
 * Page_Load reads ContactID, CompanyID and ActivityID from the query string and resolves which
 * contact acts as the company. On the first request it binds the grid and reopens it with the
 * requested activity in edit mode. FillActivites rebinds after every action; RowDataBound colours
 * and locks rows and finds the requested activity, LoadEditRow fills the edit row's controls, and
 * SaveRow writes an edited row back. The data key order set in FillActivites is what LoadEditRow,
 * SaveRow and the delete handlers index into.
 */
using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Data;
using System.Globalization;
using System.Drawing;
using System.Resources;

using Renmenex.Contact;
using Renmenex.Contact.UI;
using Renmenex.ContentUpdate;
using Utility = Renmenex.ContentUpdate.Utility;

using Calendar = System.Web.UI.WebControls.Calendar;

public class infocontrols_ActivityInfo : System.Web.UI.UserControl
{
    // lokale Variable für die Input-Parameter für den ContactInfo
    protected Renmenex.Labelling.Labelling CULabelling;
    protected Contact Contact;
    /// <summary>
    /// The contact stored as the activity's company; this can be the contact itself.
    /// </summary>
    protected Contact Company;
    int CompanyID;
    int ActivityID;
    int ContactID;
    int MaskLanguage;

    Activities activities;
    protected string CategoryTitel;
    protected string CategoryFooter;
    protected string FollowUpText;
    /// <summary>
    /// Created in FillActivites and read by RowDataBound for the row colour, so rows must be bound
    /// through FillActivites.
    /// </summary>
    protected ActivityStatus activityStatus;

    protected string EditLabel;
    protected string DeleteLabel;
    protected string SaveLabel;
    protected string CancelLabel;

    protected HtmlAnchor TitleLink;
    protected ImageButton NewImageButton;
    protected GridView ActivityGrid;
    protected HtmlGenericControl DeletePanel;
    protected HtmlGenericControl DeleteTitleLabel;
    protected ImageButton DeleteCloseImageButton;
    protected HtmlGenericControl DeleteTextLabel;
    protected Button DeleteDeleteButton;
    protected Button DeleteCancelButton;
    protected TextBox DeleteItemTextBox;

    protected void Page_Load(object sender, EventArgs e)
    {
        // Schalte MaskLanguage auf Defaultwert des userControls, wenn keine
        // Session gesetzt ist.
        MaskLanguage = 0;
        try
        {
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
        }
        catch { }
        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);

        // The button is re-enabled on every load, so the lock set in NewImageButton_Click lasts
        // only for that one response.
        NewImageButton.Enabled = true;

        // Wenn keine aufrufende Seite vorhanden, Input Daten aus der QueryString des Requests holen:
        if (Request.QueryString["ContactID"] != null && Request.QueryString["ContactID"] != "")
        {
            ContactID = Convert.ToInt32(Request.QueryString["ContactID"]);
            if (Request.QueryString["CompanyID"] != null)
            {
                CompanyID = Convert.ToInt32(Request.QueryString["CompanyID"]);
            }
            if (Request.QueryString["ActivityID"] != null)
            {
                ActivityID = Convert.ToInt32(Request.QueryString["ActivityID"]);
            }


            Contact = new Contact(ContactID.ToString());
            // An "m" query value is written into the contact's Email field before Search is called
            // on it.
            if (Request.QueryString["m"] != null)
            {
                String Input = Request.QueryString["m"];
                Contact.Email = Input;
                Contact.Search();
            }

            // A type "2" contact is its own company; otherwise the CompanyID query value wins,
            // then Contact.CompanyID, and if both are 0 the contact stands in for its company.
            // E.g. ContactID 12, no CompanyID and Contact.CompanyID 0 give CompanyID 12.
            if (Contact.ContactTypeID == "2") // Die Person ist selbst eine Firma
            {
                CompanyID = ContactID;
                Company = Contact;
            }
            else
            {
                if (CompanyID == 0)
                {
                    CompanyID = Contact.CompanyID;
                }
                if (CompanyID == 0) // Auch Contact.CompanyID nicht vorhanden => Person ist freier Kontakt
                {
                    CompanyID = ContactID;
                    Company = Contact;
                }
                else
                {
                    Company = new Contact(CompanyID.ToString());
                }
            }
            Labelling();
            // Binding happens here only on the first request; later binds come from the event
            // handlers.
            if (!Page.IsPostBack)
            {
                string Activity = "0";
                Activity = Renmenex.ContentUpdate.Utility.GetSettingValue("Activity");
                // A setting value of "0" leaves the grid unbound; any other value shows the list.
                if (Activity != "0")
                {
                    // The first bind lets RowDataBound find the requested ActivityID and set
                    // IndexID; the second bind opens that row for editing. E.g. a match in row 2
                    // leads to FillActivites(2).
                    FillActivites(-1);
                    if (IndexID > -1)
                    {
                        FillActivites(IndexID);
                    }
                }
            }

        }
    }

    private void Labelling()
    {
        TitleLink.InnerText = CULabelling.getString("ActivityLabel");
        TitleLink.Attributes.Add("href", "../activity.aspx?ContactID=" + Contact.ContactID);

        NewImageButton.AlternateText = CULabelling.getString("NewEntryButton");
        // Columns are addressed by position, so the markup must keep this order: date/status,
        // notice, responsible/contact person, project/contact type, with the buttons in the fifth
        // cell.
        ActivityGrid.Columns[0].HeaderText = CULabelling.getString("DateLabel") + "<br/>" + CULabelling.getString("StatusLabel");
        ActivityGrid.Columns[1].HeaderText = CULabelling.getString("NoticeLabel");
        ActivityGrid.Columns[2].HeaderText = CULabelling.getString("ResponsibleLabel") + "<br/>" + CULabelling.getString("ContactPersonLabel");
        ActivityGrid.Columns[3].HeaderText = CULabelling.getString("ProjectTypeLabel") + "<br/>" + CULabelling.getString("ContactTypeLabel");
        FollowUpText = CULabelling.getString("FollowUpLabel");
        EditLabel = CULabelling.getString("EditButton");
        DeleteLabel = CULabelling.getString("DeleteButton");
        SaveLabel = CULabelling.getString("SaveButton");
        CancelLabel = CULabelling.getString("CancelButton");

        DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");
        DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
        DeleteDeleteButton.Text = CULabelling.getString("DeleteButton");
        DeleteCancelButton.Text = CULabelling.getString("CancelButton");
        DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");
    }




    /// <summary>
    /// Rebind shortcuts: -1 means no row is in edit mode, and no new row is added.
    /// </summary>
    private void FillActivites(int editIndex)
    {
        FillActivites(editIndex, false);
    }
    private void FillActivites(int editIndex, bool newRow)
    {
        FillActivites(editIndex, newRow, 0, 0, 0, 0);
    }

    /// <summary>
    /// The contact's activities are reloaded on every call, so the grid shows the stored state plus
    /// at most one unsaved row.
    /// </summary>
    private void FillActivites(int editIndex, bool newRow, int parentActivityID, int projectTypeID, int responsibleID, int activityContactID)
    {
        activityStatus = new ActivityStatus(MaskLanguage);
        activities = new Activities(int.Parse(Contact.ContactID), MaskLanguage, 5);
        // A new row is a blank activity dated today inserted at position 0, which is why callers
        // pair newRow with edit index 0.
        if (newRow)
        {
            Renmenex.Contact.Activity tempActivity = new Renmenex.Contact.Activity();
            tempActivity.ActivityDate = DateTime.Today.Date;

            // For a follow-up, the new row takes over the parent's project type, responsible and
            // contact person and gets activity type 7.
            if (parentActivityID != 0)
            {
                tempActivity.ParentActivityID = parentActivityID;
                tempActivity.ProjectTypeID = projectTypeID;
                tempActivity.ResponsibleID = responsibleID;
                tempActivity.ContactID = activityContactID;
                tempActivity.ActivityTypeID = 7;
            }

            activities.Insert(0, tempActivity);
        }

        ActivityGrid.DataSource = activities;
        // This order fixes the DataKeys Values positions: 0 ActivityID, 1 ResponsibleID, 2
        // ContactID, 3 ProjectTypeID, 4 ActivityTypeID, 5 ActivityStatusID.
        ActivityGrid.DataKeyNames = new string[] { "ActivityID", "ResponsibleID", "ContactID", "ProjectTypeID", "ActivityTypeID", "ActivityStatusID" };
        ActivityGrid.EditIndex = editIndex;
        ActivityGrid.DataBind();



        // The edit controls exist only after DataBind, so the edit row is filled afterwards;
        // editIndex must lie within the bound rows.
        if (editIndex > -1)
        {
            LoadEditRow(ActivityGrid.Rows[editIndex], newRow, responsibleID);
        }
    }


    protected void ActivityGrid_RowDataBound(object sender, GridViewRowEventArgs e)
    {
        DateTime parsedDateTime;
        string tempString = "";
        // The activity date is written as a short date string and read back with the de-CH format
        // before it is compared with today's date.
        DateTimeFormatInfo dfi = new CultureInfo("de-CH", false).DateTimeFormat;
        int rowIndex = e.Row.RowIndex;
        if (e.Row.DataItemIndex > -1)
        {
            if (e.Row.RowType == DataControlRowType.DataRow) // Data row, all edit, delete and cancel Buttons visible
            {
                // Farbe entsprechend dem Activity Status einstellen:
                tempString = ((Activity)e.Row.DataItem).ActivityDate.ToShortDateString();
                parsedDateTime = Convert.ToDateTime(tempString, dfi);
                
                // Only activities dated before today get their status colour, resolved by name
                // through Color.FromName; today's and future ones keep the grid style.
                if (parsedDateTime.CompareTo(DateTime.Now.Date) < 0)
                {
                    e.Row.BackColor = Color.FromName(activityStatus.FindByStatus(Convert.ToInt32(((Activity)e.Row.DataItem).ActivityStatusID)).ActivityColor);
                }

                bool editable = false; 
                // Role IDs above 4 may edit any row; other users may edit only rows they own or
                // are responsible for. The row already in edit mode stays editable so its buttons
                // remain.
                if (Renmenex.ContentUpdate.Identity.RoleId > 4 || e.Row.RowIndex == ActivityGrid.EditIndex)
                {
                    editable = true;
                }
                else
                {
                    if (((Activity)e.Row.DataItem).OwnerID == Identity.ContactId)
                        editable = true;
                    else if (((Activity)e.Row.DataItem).ResponsibleID == Identity.ContactId)
                        editable = true;
                }
                if (!editable)
                {
                    // Hiding every control in the fifth cell removes all of that row's buttons.
                    for (int i = 0; i < e.Row.Cells[4].Controls.Count; i++)
                    {
                        e.Row.Cells[4].Controls[i].Visible = false;
                    }

                }

                // The first cell's text is compared with the requested ActivityID; a match stores
                // the row index for the second bind in Page_Load.
                if (ActivityID != 0 && e.Row.Cells[0].Text == ActivityID.ToString()) 
                {
                    IndexID = e.Row.RowIndex;
                }
                
            }
        }

        if (e.Row.RowType == DataControlRowType.Pager)
        {
            Label PageLabel = new Label();
            PageLabel.Text = CULabelling.getString("PageLabel");
            PageLabel.CssClass = "GridPagerText";
            // The label is placed in front of the pager's content inside its single cell.
            e.Row.Controls[0].Controls.AddAt(0, PageLabel);
        }
    }
    protected void ActivityGrid_RowEditing(object sender, GridViewEditEventArgs e)
    {
        FillActivites(e.NewEditIndex);
    }

    /// <summary>
    /// Fills the edit row after DataBind: calendar, validator message and five drop-downs, each
    /// rebuilt from its source and then set to the row's current value.
    /// </summary>
    private void LoadEditRow(GridViewRow EditGridRow, bool newRow, int responsibleId)
    {
        string selectedValue = "0";
        Calendar calender = (Calendar)EditGridRow.FindControl("calender");
        TextBox NewDateTextBox = (TextBox)EditGridRow.FindControl("DateTextBox");
        HtmlGenericControl CalendarPanel = (HtmlGenericControl)EditGridRow.FindControl("CalendarPanel");

        // An empty or unparsable date falls back to today, so a new row's calendar opens on the
        // current month.
        try
        {
            calender.SelectedDate = Convert.ToDateTime(NewDateTextBox.Text);
            calender.VisibleDate = calender.SelectedDate;
        }
        catch (Exception)
        {
            calender.SelectedDate = DateTime.Today;
            calender.VisibleDate = calender.SelectedDate;
        }
        
        // The calendar panel is shown in the browser when the date box gets focus, without a
        // postback.
        NewDateTextBox.Attributes.Add("onfocus", "document.getElementById('" + CalendarPanel.ClientID + "').style.display='block'");


        RangeValidator DateValidator = (RangeValidator)EditGridRow.FindControl("DateValidator");
        DateValidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");

        DropDownList NewResposibleDropDown = (DropDownList)EditGridRow.FindControl("ResposibleDropDown");
        // The responsible list depends on newRow and on the CompanyID setting, which must parse as
        // an int.
        Responsibles responsibles = new Responsibles(newRow, int.Parse(Utility.GetSettingValue("CompanyID")));
        NewResposibleDropDown.Items.Clear();
        NewResposibleDropDown.AppendDataBoundItems = true;
        NewResposibleDropDown.DataSource = responsibles;
        NewResposibleDropDown.DataTextField = "UserName";
        NewResposibleDropDown.DataValueField = "ID";
        NewResposibleDropDown.DataBind();
        // A new row preselects the given responsible, or the current user when 0 is passed; an
        // existing row uses data key 1.
        if (newRow)
        {
            if (responsibleId == 0)
            {
                selectedValue = Convert.ToString(Identity.ContactId);
            }
            else
            {
                selectedValue = Convert.ToString(responsibleId);
            }
        }
        else
        {
            selectedValue = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[1].ToString();
        }
        LoadDropDownIndex(NewResposibleDropDown, selectedValue);
        // An empty key value falls back to the current user; if that user is not in the list, the
        // error is ignored.
        if (selectedValue == "")
        {
            try
            {
                NewResposibleDropDown.Items.FindByValue(Renmenex.ContentUpdate.Identity.ContactId.ToString()).Selected = true;
            }
            catch { } //ignore

        }

        DropDownList NewActivityStatusDropDown = (DropDownList)EditGridRow.FindControl("ActivityStatusDropDown");
        ActivityStatus activityStatus = new ActivityStatus(MaskLanguage);
        NewActivityStatusDropDown.Items.Clear();
        NewActivityStatusDropDown.AppendDataBoundItems = true;
        NewActivityStatusDropDown.DataSource = activityStatus;
        NewActivityStatusDropDown.DataTextField = "ActivityStatusName";
        NewActivityStatusDropDown.DataValueField = "ID";
        NewActivityStatusDropDown.DataBind();
        selectedValue = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[5].ToString();
        LoadDropDownIndex(NewActivityStatusDropDown, selectedValue);

        DropDownList NewEmployeeDropDown = (DropDownList)EditGridRow.FindControl("EmployeeDropDown");
        NewEmployeeDropDown.Items.Clear();
        NewEmployeeDropDown.AppendDataBoundItems = true;
        selectedValue = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[2].ToString();
        // For a company, the list holds its employees and the row's contact person is preselected;
        // for a person, the list holds only that person, who is preselected.
        if (Contact.ContactTypeID == "2") // Contact ist selbst Firma
        {
            NewEmployeeDropDown.DataSource = Contact.Employees;
        }
        else // Contact ist Kontaktperson einer Firma
        {
            Employees emp = new Employees();
            emp.Add(Contact);
            NewEmployeeDropDown.DataSource = emp;
            selectedValue = Contact.ContactID;

        }
        NewEmployeeDropDown.DataTextField = "FullName";
        NewEmployeeDropDown.DataValueField = "ContactID";
        NewEmployeeDropDown.DataBind();
        LoadDropDownIndex(NewEmployeeDropDown, selectedValue);
        // The blank entry with value "0" is added after selecting, so a selected person stays
        // selected; with no selection the blank entry comes first.
        NewEmployeeDropDown.Items.Insert(0, new ListItem("", "0"));// Kontaktperson leeren anfügen

        DropDownList NewProjectTypeDropDown = (DropDownList)EditGridRow.FindControl("ProjectTypeDropDown");
        ProjectTypes projectTypes = new ProjectTypes();
        NewProjectTypeDropDown.Items.Clear();
        NewProjectTypeDropDown.AppendDataBoundItems = true;
        NewProjectTypeDropDown.DataSource = projectTypes;
        NewProjectTypeDropDown.DataTextField = "ProjectTypeName";
        NewProjectTypeDropDown.DataValueField = "ID";
        NewProjectTypeDropDown.DataBind();
        selectedValue = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[3].ToString();
        LoadDropDownIndex(NewProjectTypeDropDown, selectedValue);

        DropDownList NewActivityTypeDropDown = (DropDownList)EditGridRow.FindControl("ActivityTypeDropDown");
        ActivityTypes ActivityTypetypes = new ActivityTypes(0, MaskLanguage);
        NewActivityTypeDropDown.Items.Clear();
        NewActivityTypeDropDown.AppendDataBoundItems = true;
        NewActivityTypeDropDown.DataSource = ActivityTypetypes;
        NewActivityTypeDropDown.DataTextField = "ActivityTypeName";
        NewActivityTypeDropDown.DataValueField = "ID";
        NewActivityTypeDropDown.DataBind();
        selectedValue = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[4].ToString();
        LoadDropDownIndex(NewActivityTypeDropDown, selectedValue);

    }

    /// <summary>
    /// Selects the item whose value equals selectedValue. Empty, null and "0" leave the selection
    /// unchanged; for an unknown value FindByValue returns null, the call throws, and the selection
    /// is cleared.
    /// </summary>
    private void LoadDropDownIndex(DropDownList ddl, string selectedValue)
    {
        if ((selectedValue != "" && selectedValue != null) && selectedValue != "0")
        {
            try
            {
                // Clearing first keeps the DropDownList from holding two selected items, which
                // ASP.NET rejects at render.
                ddl.SelectedIndex = -1;
                ddl.Items.FindByValue(selectedValue).Selected = true;
            }
            catch
            {
                ddl.SelectedIndex = -1;
            }
        }
    }
    protected void ActivityGrid_RowCancelingEdit(object sender, GridViewCancelEditEventArgs e)
    {
        FillActivites(-1);
    }
    /// <summary>
    /// Deleting only asks first: the activity ID is kept in a text box so it survives the postback
    /// to the confirm button, and the confirm panel is shown.
    /// </summary>
    protected void ActivityGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
    {
        ActivityGrid.Rows[e.RowIndex].CssClass = "GridEditRow";
        DeleteItemTextBox.Text = ActivityGrid.DataKeys[e.RowIndex].Values[0].ToString();
        DeletePanel.Visible = true;
    }
    protected void DeleteCancelButton_Click(object sender, EventArgs e)
    {
        DeletePanel.Visible = false;
        FillActivites(-1);
    }
    protected void DeleteDeleteButton_Click(object sender, EventArgs e)
    {
        Activity tempActivity= new Activity();
        tempActivity.ActivityID = Convert.ToInt32(DeleteItemTextBox.Text);
        tempActivity.Load();
        // Rights are checked again on the loaded activity with the same rule as in RowDataBound;
        // without them nothing is deleted, but the panel still closes.
        if (Renmenex.ContentUpdate.Identity.RoleId > 4 || tempActivity.OwnerID == Identity.ContactId || tempActivity.ResponsibleID == Identity.ContactId)
            tempActivity.Delete();
        DeletePanel.Visible = false;
        FillActivites(-1);

    }
    protected void ActivityGrid_RowUpdating(object sender, GridViewUpdateEventArgs e)
    {
        SaveRow(e.RowIndex);
        FillActivites(-1);
    }

    private void SaveRow(int GridRowIndex)
    {
        SaveRow(GridRowIndex, false);
    }
    /// <summary>
    /// Reads the given row's edit controls and saves them as one activity; with nachfassen it then
    /// opens a new follow-up row at the top.
    /// </summary>
    private void SaveRow(int GridRowIndex, bool nachfassen)
    {
        // Saving logic
        string ActivityID = ActivityGrid.DataKeys[GridRowIndex].Values[0].ToString();

        // An empty key is read as 0.
        if (ActivityID == "") ActivityID = "0";

        DropDownList EmployeeDropDownEdit = (DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[2].FindControl("EmployeeDropDown");
        string ContactPersonId = EmployeeDropDownEdit.SelectedValue;

        // Only an empty selection falls back to the page's ContactID; the blank entry has value
        // "0" and is saved as 0.
        if (ContactPersonId == "") ContactPersonId = ContactID.ToString();

        string ActivityDateEdit = ((TextBox)ActivityGrid.Rows[GridRowIndex].Cells[0].FindControl("DateTextBox")).Text;
        
        Activity tempActivity = new Activity();
        tempActivity.ActivityID = Convert.ToInt32(ActivityID);
        tempActivity.ActivityTypeID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[3].FindControl("ActivityTypeDropDown")).SelectedValue);
        tempActivity.ProjectTypeID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[3].FindControl("ProjectTypeDropDown")).SelectedValue);
        tempActivity.ResponsibleID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[2].FindControl("ResposibleDropDown")).SelectedValue);
        // The parent link is reset to 0 on every save, and the owner becomes the current user,
        // even when editing.
        tempActivity.ParentActivityID = 0;
        tempActivity.ActivityStatusID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[0].FindControl("ActivityStatusDropDown")).SelectedValue);
        tempActivity.CompanyID = CompanyID;
        tempActivity.ContactID = Convert.ToInt32(ContactPersonId);
        tempActivity.OwnerID = Renmenex.ContentUpdate.Identity.ContactId;
        // Convert.ToDateTime throws on text it cannot parse.
        tempActivity.ActivityDate = Convert.ToDateTime(ActivityDateEdit).Date;
        tempActivity.Notice = ((TextBox)ActivityGrid.Rows[GridRowIndex].Cells[1].FindControl("NoticeTextBox")).Text;
        tempActivity.Save();

        if (nachfassen)
        {
            // The saved activity's ID and fields become the parent values of the new row at index
            // 0.
            FillActivites(0, true, tempActivity.ActivityID, tempActivity.ProjectTypeID, tempActivity.ResponsibleID, tempActivity.ContactID);
        }
    }

    protected void NewImageButton_Click(object sender, ImageClickEventArgs e)
    {
        FillActivites(0, true);
        NewImageButton.Enabled = false; // allow only one new activity at the same time
    }
    protected void calender_SelectionChanged(object sender, EventArgs e)
    {
        // Calendar events come only from the edit row, so EditIndex points at it.
        GridViewRow EditGridRow = ActivityGrid.Rows[ActivityGrid.EditIndex];
        Calendar calender = (Calendar)EditGridRow.FindControl("calender");
        TextBox NewDateTextBox = (TextBox)EditGridRow.FindControl("DateTextBox");
        HtmlGenericControl CalendarPanel = (HtmlGenericControl)EditGridRow.FindControl("CalendarPanel");

        // After a date is picked the panel is hidden and the date box gets the short date string.
        CalendarPanel.Style["display"] = "none";
        NewDateTextBox.Text = calender.SelectedDate.ToShortDateString();
    }
    protected void ActivityGrid_RowCommand(object sender, GridViewCommandEventArgs e)
    {
        // Nachfassen saves the row in edit mode and then shows a follow-up row; other commands are
        // handled by the row events.
        if (e.CommandName == "Nachfassen")
        {
            SaveRow(ActivityGrid.EditIndex, true);
        }
    }
    protected void calender_VisibleMonthChanged(object sender, MonthChangedEventArgs e)
    {
        GridViewRow EditGridRow = ActivityGrid.Rows[ActivityGrid.EditIndex];
        HtmlGenericControl CalendarPanel = (HtmlGenericControl)EditGridRow.FindControl("CalendarPanel");
        // Month navigation posts back; setting display to block keeps the calendar open, since it
        // was first opened only in the browser.
        CalendarPanel.Style["display"] = "block";
    }

    /// <summary>
    /// -1 means no row matched the requested ActivityID; RowDataBound sets it during the first
    /// bind.
    /// </summary>
    private int IndexID = -1;
}
