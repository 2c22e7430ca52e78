/*
 * Lists the activities of one contact in a paged GridView and lets the user add, edit, delete and
 * follow up on them inline. Page_Load takes the contact and its company from the query string and
 * sets the labels. On the first request it binds the grid when the "Activity" setting is not "0".
 * Every rebind goes through the six-argument FillActivites. It reloads the Activities collection,
 * can put an unsaved Activity at row 0, binds the grid and then fills the edit row's dropdowns
 * through LoadEditRow. Deleting takes two steps: RowDeleting keeps the id in ViewState and shows a
 * confirmation panel, and the panel's Delete button removes the record.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Labelling;
using System.Globalization;
using System.Web.Profile;
using Utility = Renmenex.ContentUpdate.Utility;

public class ActivityOverview : System.Web.UI.UserControl
{
    /// <summary>
    /// Stays -1 unless ActivityGrid_RowDataBound finds a row matching the ActivityID from the query
    /// string. Page_Load reads it after the first bind to open that row for editing.
    /// </summary>
    private int IndexID = -1;
    protected Renmenex.Labelling.Labelling CULabelling;

    protected Renmenex.Contact.Contact Contact;

    protected Renmenex.Contact.Contact Company;


    private int CompanyID;
    private int ActivityID;
    private int ContactID;
    /// <summary>
    /// Language id passed to the labelling, status, type and activity lookups. It stays 0 when
    /// reading Identity.UILanguageId throws.
    /// </summary>
    private int MaskLanguage;
    /// <summary>
    /// Rebuilt on each FillActivites call, so nothing in it lasts from one request to the next.
    /// </summary>
    private Activities activities;
    protected String CategoryTitel;
    protected String CategoryFooter;
    protected String FollowUpText;
    protected ActivityStatus activityStatus;

    protected HtmlAnchor TitleLink;
    protected ImageButton NewImageButton;
    protected ValidationSummary ValidationSummary1;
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
        MaskLanguage = 0;
        // Any exception from the identity is swallowed, so the control falls back to language 0
        // instead of failing the page.
        try
        {
            MaskLanguage = Identity.UILanguageId;
        }
        catch
        {
        }

        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
        NewImageButton.Enabled = true;
        // Labelling and binding run only when ContactID is present and not empty. Convert.ToInt32
        // throws FormatException on a non-numeric value.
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
            Contact = new Renmenex.Contact.Contact(ContactID.ToString());
            // direktwahl
            if (Request.QueryString["m"] != null)
            {
                String email = Request.QueryString["m"];
                Contact.Email = email;
                Contact.Search();
            }

            // A contact of type "2" is treated as the company itself. Otherwise a CompanyID from
            // the query string wins, then the contact's own CompanyID, and if both are 0 the
            // contact stands in for its company. Example: ContactID=15, no CompanyID in the query
            // string, Contact.CompanyID=0 gives CompanyID=15 and Company=Contact.
            if (Contact.ContactTypeID == "2")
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
                if (CompanyID == 0)
                {
                    CompanyID = ContactID;
                    Company = Contact;
                }
                else
                {
                    Company = new Renmenex.Contact.Contact(CompanyID.ToString());
                }
            }

            Labelling();
            // On postbacks the event handlers rebind the grid, so this bind happens only once. The
            // first pass with -1 runs RowDataBound, which may set IndexID. The second pass opens
            // that row in edit mode. Example: ActivityID=42 bound at row 3 gives IndexID=3, then
            // FillActivites(3).
            if (!Page.IsPostBack)
            {
                String aktiv = "0";
                aktiv =  Utility.GetSettingValue("Activity");
                if (aktiv != "0")
                {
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
            TitleLink.Attributes.Add("href", "../activity.aspx?ContactID=" + Contact.ContactID );
            
            NewImageButton.AlternateText = CULabelling.getString("NewEntryButton");


            // Indexes 0 to 5 must follow the grid's column order. Column 6 holds the row actions
            // that RowDataBound hides.
            ActivityGrid.Columns[0].HeaderText = CULabelling.getString("DateLabel");
            ActivityGrid.Columns[1].HeaderText = CULabelling.getString("ResponsibleLabel");
            ActivityGrid.Columns[2].HeaderText = CULabelling.getString("ProjectTypeLabel") + "<br/>" + CULabelling.getString("ContactTypeLabel");
            ActivityGrid.Columns[3].HeaderText = CULabelling.getString("NoticeLabel");
            ActivityGrid.Columns[4].HeaderText = CULabelling.getString("ContactPersonLabel");
            ActivityGrid.Columns[5].HeaderText = CULabelling.getString("StatusLabel");
            FollowUpText = CULabelling.getString("FollowUpLabel");
 
            DeleteTitleLabel.InnerText = CULabelling.getString("DeleteLabel");
            DeleteTextLabel.InnerHtml = CULabelling.getString("DeleteQuestionMessage");
            DeleteDeleteButton.Text = CULabelling.getString("DeleteButton");
            DeleteCancelButton.Text = CULabelling.getString("CancelButton");
            DeleteCloseImageButton.AlternateText = CULabelling.getString("CloseButton");

        }


    protected void ActivityGrid_RowDataBound(Object sender, GridViewRowEventArgs e)
    {

        DateTime dateActivity;
        String ActivityDate = "";
        // The activity date is turned into a short date string and parsed back with the de-CH
        // format. This gives a date without a time, which is then compared to today.
        DateTimeFormatInfo dataBaseDate = new CultureInfo("de-CH", false).DateTimeFormat;
        int index = e.Row.RowIndex;
        // Header, footer and pager rows have DataItemIndex -1, so only bound data rows get past
        // this check.
        if (e.Row.DataItemIndex > -1)
        {
            if (e.Row.RowType == DataControlRowType.DataRow)
            {
                ActivityDate = ((Activity)e.Row.DataItem).ActivityDate.ToShortDateString();
                dateActivity = Convert.ToDateTime(ActivityDate, dataBaseDate);
                // Past-dated rows whose status name is "offen" are highlighted, and the row parity
                // keeps the striping. Example: row 2 becomes "row highlightrow" and row 3 becomes
                // "altrow highlightrow". The edit row's class below replaces either one.
                if (dateActivity.CompareTo(DateTime.Now.Date) < 0 && ((Activity)e.Row.DataItem).ActivityStatus == "offen")
                {
                    if (index % 2 == 0)
                    {
                        e.Row.CssClass = "row highlightrow";
                    }
                    else
                    {
                        e.Row.CssClass = "altrow highlightrow";
                    }
                }
                if (e.Row.RowIndex == ActivityGrid.EditIndex)
                {
                    e.Row.CssClass = "editrow";
                }
                // ist der Eintrag vom eingeloggten  User?
                bool mutierbar = false;
                // The actions stay visible when the user's role id is above 4, when the row is in
                // edit mode, or when the current user is the row's owner or responsible person. In
                // any other case every control in cell 6 is hidden.
                if (Identity.RoleId > 4 || e.Row.RowIndex == ActivityGrid.EditIndex)
                {
                    mutierbar = true;
                }
                else
                {
                    if (((Activity)e.Row.DataItem).OwnerID == Identity.ContactId)
                    {
                        mutierbar = true;
                    }
                    else
                    {
                        if (((Activity)e.Row.DataItem).ResponsibleID == Identity.ContactId)
                        {
                            mutierbar = true;  
                        }
                    }
                }

                if (!mutierbar)
                {
                    for (int x = 0; x < e.Row.Cells[6].Controls.Count; x++)
                    {
                        e.Row.Cells[6].Controls[x].Visible = false;
                    }
                }
                
                // Records the index of the row whose first cell text equals ActivityID, for
                // Page_Load's second bind.
                if (ActivityID != 0 && e.Row.Cells[0].Text == ActivityID.ToString())
                {
                    IndexID = e.Row.RowIndex;
                }
            }
        }

        // Puts a localized label in front of the pager links in the pager row's first cell.
        if (e.Row.RowType == DataControlRowType.Pager)
        {
            Label PagerLabel = new Label();
            PagerLabel.Text = CULabelling.getString("PageLabel");
            PagerLabel.CssClass = "GridPagerText";
            e.Row.Controls[0].Controls.AddAt(0, PagerLabel);

        }
    }

    /// <summary>
    /// The grid is rebound with the new edit index so that LoadEditRow can fill the dropdowns of
    /// the row now in edit mode.
    /// </summary>
    protected void ActivityGrid_RowEditing(object sender, GridViewEditEventArgs e)
    {
        FillActivites(e.NewEditIndex);
    }



    /// <summary>
    /// Fills the calendar and the dropdowns of the row being edited. Preselected values come from
    /// DataKeys by position: [1] responsible, [2] contact, [3] project type, [4] activity type, [5]
    /// status. This order must match DataKeyNames in FillActivites. newRow and ResponsibleId only
    /// change how the responsible person is chosen.
    /// </summary>
    private void LoadEditRow(GridViewRow EditGridRow, bool newRow, int ResponsibleId)
    {
        String index = "0";
        System.Web.UI.WebControls.Calendar calender = (System.Web.UI.WebControls.Calendar)EditGridRow.FindControl("calender");
        TextBox DateTextBox = (TextBox)EditGridRow.FindControl("DateTextBox");
        HtmlGenericControl CalenderPanel = (HtmlGenericControl)EditGridRow.FindControl("CalendarPanel");
        // If the date text is empty or can't be parsed, the calendar falls back to today.
        try
        {
            calender.SelectedDate = Convert.ToDateTime(DateTextBox.Text);
            calender.VisibleDate = calender.SelectedDate;
        }
        catch (Exception)
        {
            calender.SelectedDate = DateTime.Today;
            calender.VisibleDate = calender.SelectedDate;
        }
        
  
        RangeValidator datevalidator = (RangeValidator)EditGridRow.FindControl("DateValidator");
        datevalidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");

        DropDownList ResponsibleDropDown = (DropDownList)EditGridRow.FindControl("ResposibleDropDown");
        // Int32.Parse throws if the CompanyID setting is missing or not numeric.
        Responsibles responsiblesData = new Responsibles(newRow, Int32.Parse(Utility.GetSettingValue("CompanyID")));
        // With AppendDataBoundItems on, clearing first stops the items from piling up over
        // repeated binds.
        ResponsibleDropDown.Items.Clear();
        ResponsibleDropDown.AppendDataBoundItems = true;
        ResponsibleDropDown.DataSource = responsiblesData;
        ResponsibleDropDown.DataTextField = "UserName";
        ResponsibleDropDown.DataValueField = "ID";
        ResponsibleDropDown.DataBind();
        // wenn es einen neuen Eintrag gibt, muss auf den angezeigten Kontakt der Mitarbeiter
        // gesucht werden, wenn der Kunde keine Mitarbeiter hat muss es der Eingeloggte sein
        if (newRow)
        {
            // A plain new row passes 0, which preselects the current user. A follow-up row passes
            // the responsible person from the saved activity. An existing row uses its data key.
            if (ResponsibleId == 0)
            {
                index = Identity.ContactId.ToString();
            }
            else
            {
                index = ResponsibleId.ToString();
            }
        }
        else
        {
            index = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[1].ToString();
        }
        LoadDropDownIndex(ResponsibleDropDown, index);
        // If the key value is empty, the current user is selected instead. The catch covers
        // FindByValue returning null when that user is not in the list.
        if (index == "")
        {
            try
            {
                ResponsibleDropDown.Items.FindByValue(Identity.ContactId.ToString()).Selected = true;
            }
            catch
            { 
            
            }
        }
        // Cell 1 Activity Status
        DropDownList ActivityStatusDropDown = (DropDownList)EditGridRow.FindControl("ActivityStatusDropDown");
        ActivityStatus condtionData = new ActivityStatus(MaskLanguage);
        ActivityStatusDropDown.Items.Clear();
        ActivityStatusDropDown.AppendDataBoundItems = true;
        ActivityStatusDropDown.DataSource = condtionData;
        ActivityStatusDropDown.DataTextField = "ActivityStatusName";
        ActivityStatusDropDown.DataValueField = "ID";
        ActivityStatusDropDown.DataBind();
        index = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[5].ToString();
        LoadDropDownIndex(ActivityStatusDropDown, index);

        // Cell 2 Firma
        DropDownList EmployeeDropDown = (DropDownList)EditGridRow.FindControl("EmployeeDropDown");
        EmployeeDropDown.Items.Clear();
        EmployeeDropDown.AppendDataBoundItems = true;
        index = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[2].ToString();
       
        // A company lists its employees and preselects the row's contact. A person contact gives a
        // one-item list holding that contact, which is preselected whatever the row's key says.
        if (Contact.ContactTypeID == "2")
        {
            EmployeeDropDown.DataSource = Contact.Employees;
        }
        else
        {
            Employees company = new Employees();
            company.Add(Contact);
            EmployeeDropDown.DataSource = company;
            index = Contact.ContactID;  
        }
        EmployeeDropDown.DataTextField = "FullName";
        EmployeeDropDown.DataValueField = "ContactID";
        EmployeeDropDown.DataBind();
        LoadDropDownIndex(EmployeeDropDown, index);

        // The blank "0" entry is added after preselection, so it doesn't affect which item is
        // chosen.
        EmployeeDropDown.Items.Insert(0, new ListItem("", "0"));
        // Cell 3 ProjektTypes
        DropDownList ProjectTypeDropDown = (DropDownList)EditGridRow.FindControl("ProjectTypeDropDown");
        ProjectTypes projecttypesData = new ProjectTypes();
        ProjectTypeDropDown.Items.Clear();
        ProjectTypeDropDown.AppendDataBoundItems = true;
        ProjectTypeDropDown.DataSource = projecttypesData;
        ProjectTypeDropDown.DataTextField = "ProjectTypeName";
        ProjectTypeDropDown.DataValueField = "ID";
        ProjectTypeDropDown.DataBind();
        index = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[3].ToString();
        LoadDropDownIndex(ProjectTypeDropDown, index);

        // Cell 4 Kontaktmittelt
        DropDownList ActivityTypeDropDown = (DropDownList)EditGridRow.FindControl("ActivityTypeDropDown");
        ActivityTypes activitytypesData = new ActivityTypes(0, MaskLanguage);
        ActivityTypeDropDown.Items.Clear();
        ActivityTypeDropDown.AppendDataBoundItems = true;
        ActivityTypeDropDown.DataSource = activitytypesData;
        ActivityTypeDropDown.DataTextField = "ActivityTypeName";
        ActivityTypeDropDown.DataValueField = "ID";
        ActivityTypeDropDown.DataBind();
        index = ActivityGrid.DataKeys[EditGridRow.RowIndex].Values[4].ToString();
        LoadDropDownIndex(ActivityTypeDropDown, index);



    }

    /// <summary>
    /// Leaves the selection as it is for null, empty or "0". It clears the selection first because
    /// a DropDownList throws when more than one item is selected. If the value is missing,
    /// FindByValue returns null and the exception is caught, leaving no explicit selection.
    /// </summary>
    private void LoadDropDownIndex(DropDownList ddl, String selectedValue)
    {
        if (selectedValue != "" && selectedValue != null && selectedValue != "0")
        {
            try
            {
                ddl.SelectedIndex = -1;
                ddl.Items.FindByValue(selectedValue).Selected = true;
            }
            catch
            {
                ddl.SelectedIndex = -1;
            }
        }
    }




 
    /// <summary>
    /// Rebinding with -1 leaves edit mode and drops any unsaved row put in front.
    /// </summary>
    protected void ActivityGrid_RowCancelingEdit(Object sender, GridViewCancelEditEventArgs e)
    {
        FillActivites(-1);
    }



    /// <summary>
    /// Nothing is deleted here. The row is marked, its ActivityID is kept in a text box and in
    /// ViewState, and the confirmation panel is shown. The delete happens in
    /// DeleteDeleteButton_Click on a later postback.
    /// </summary>
    protected void ActivityGrid_RowDeleting(object sender, GridViewDeleteEventArgs e)
    {

        ActivityGrid.Rows[e.RowIndex].CssClass = "GridEditRow";
        DeleteItemTextBox.Text = ActivityGrid.DataKeys[e.RowIndex].Values[0].ToString();
        ViewState["DeleteActivityID"] = DeleteItemTextBox.Text;
        DeletePanel.Visible = true;
    }

    protected void DeleteCancelButton_Click(object sender, EventArgs e)
    {
        DeletePanel.Visible = false;
        FillActivites(-1);
    }
    protected void DeleteDeleteButton_Click(object sender, EventArgs e)
    {
        // get the item
        Activity activity = new Activity();

        // The id comes back from ViewState. If the entry is missing, Convert.ToInt32 of null gives
        // 0.
        activity.ActivityID = Convert.ToInt32(ViewState["DeleteActivityID"] as String);
        activity.Delete();
        ViewState.Remove("DeleteActivityID");
        DeletePanel.Visible = false;
        FillActivites(-1);
    }

    protected void ActivityGrid_RowUpdating(object sender, GridViewUpdateEventArgs e)
    {
        // Saves the edited row, then rebinds without an edit row.
        SaveRow(e.RowIndex);
        FillActivites(-1);
    }
    private void SaveRow(int GridRowIndex)
    {
        SaveRow(GridRowIndex, false);
    }
    /// <summary>
    /// Builds an Activity from the edit row's controls and saves it. An empty ActivityID key, as on
    /// a row put in front, becomes 0. An empty contact selection falls back to the page's
    /// ContactID. With nachfassen, a follow-up row is then put in front in edit mode. It takes its
    /// parent id, project type, responsible person and contact from the saved activity.
    /// </summary>
    private void SaveRow(int GridRowIndex, bool nachfassen)
    {
        string strActivityID = ActivityGrid.DataKeys[GridRowIndex].Values[0].ToString();
        if (strActivityID == "")
        {
            strActivityID = "0";
        }

        string ContactPerson = ((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[2].FindControl("EmployeeDropDown")).SelectedValue;
        if (ContactPerson == "")
        {
            ContactPerson = ContactID.ToString();
        }

        String datumString = ((TextBox)ActivityGrid.Rows[GridRowIndex].Cells[0].FindControl("DateTextBox")).Text;

        Activity activity = new Activity();
        activity.ActivityID = Convert.ToInt32(strActivityID);
        activity.ActivityTypeID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[3].FindControl("ActivityTypeDropDown")).SelectedValue);
        activity.ProjectTypeID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[3].FindControl("ProjectTypeDropDown")).SelectedValue);
        activity.ResponsibleID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[2].FindControl("ResposibleDropDown")).SelectedValue);
        activity.ParentActivityID = 0; // bei nachfassen oder neuer Eintrag
        activity.ActivityStatusID = Convert.ToInt32(((DropDownList)ActivityGrid.Rows[GridRowIndex].Cells[0].FindControl("ActivityStatusDropDown")).SelectedValue);
        activity.CompanyID = CompanyID;
        activity.ContactID = Convert.ToInt32(ContactPerson);
        // The owner is always the current user, on inserts and on updates alike.
        activity.OwnerID = Identity.ContactId;
        // The text is parsed with the current culture, and .Date drops any time part.
        activity.ActivityDate =  Convert.ToDateTime(datumString).Date;
        activity.Notice = ((TextBox)ActivityGrid.Rows[GridRowIndex].Cells[1].FindControl("NoticeTextBox")).Text;
     
        activity.Save();
        if (nachfassen)
        {
            FillActivites(0,true, activity.ActivityID, activity.ProjectTypeID, activity.ResponsibleID, activity.ContactID);
        }
 
    }
    /// <summary>
    /// Opens row 0 in edit mode on a blank activity dated today. The button is disabled only for
    /// this response, because Page_Load enables it again on every request.
    /// </summary>
    protected void NewImageButton_Click(object sender, ImageClickEventArgs e)
    {
        FillActivites(0, true);
        NewImageButton.Enabled = false;
    }

    private void FillActivites(int editIndex)
    {
        FillActivites(editIndex, false);
    }
    
    private void FillActivites(int editIndex, bool newRow)
    {
        FillActivites(editIndex, newRow, 0, 0, 0, 0);
    }
    
    /// <summary>
    /// Reloads activities for the contact on every call, so an unsaved row put in front exists only
    /// in this render. LoadEditRow must run after DataBind, because the edit row's controls exist
    /// only after that. editIndex must lie within the rows of the current page.
    /// </summary>
    private void FillActivites(int editIndex, bool newRow, int parentActivityID, int projectTypeID, int responsibleID, int activityContactID )
    {
        activityStatus = new ActivityStatus(MaskLanguage);
        activities = new Activities( Convert.ToInt32(Contact.ContactID), MaskLanguage);
        if (newRow)
        {
            Activity activityNew = new Activity();
            activityNew.ActivityDate = DateTime.Today.Date;
            // A non-zero parent id marks a follow-up entry, which copies its fields from the
            // activity just saved.
            if (parentActivityID != 0)
            {
                activityNew.ParentActivityID = parentActivityID;
                activityNew.ProjectTypeID = projectTypeID;
                activityNew.ResponsibleID = responsibleID;
                activityNew.ContactID = activityContactID;
                activityNew.ActivityTypeID = 7; // Telefon default bei Nachfassen
            }
            activities.Insert(0, activityNew); 
        }   

        ActivityGrid.DataSource = activities;
        ActivityGrid.DataKeyNames = new string[] { "ActivityID", "ResponsibleID", "ContactID", "ProjectTypeID", "ActivityTypeID", "ActivityStatusID" };
        ActivityGrid.EditIndex = editIndex;
        ActivityGrid.DataBind();
        if (editIndex > -1)
        {
            LoadEditRow(ActivityGrid.Rows[editIndex], newRow, responsibleID);
        }
    }


    /// <summary>
    /// Writes the chosen date as a short date string in the current culture, which SaveRow and
    /// LoadEditRow parse back.
    /// </summary>
    protected void calender_SelectionChanged(object sender, EventArgs e)
    {
        GridViewRow editGridRow = ActivityGrid.Rows[ActivityGrid.EditIndex];
        System.Web.UI.WebControls.Calendar calender = (System.Web.UI.WebControls.Calendar)editGridRow.FindControl("calender");
        TextBox DateTextBox = (TextBox)editGridRow.FindControl("DateTextBox");
        DateTextBox.Text = calender.SelectedDate.ToShortDateString();
    }


    protected void ActivityGrid_RowCommand(object sender, GridViewCommandEventArgs e)
    {
        // Saves the current edit row and then opens a follow-up row through SaveRow's second
        // overload.
        if (e.CommandName == "Nachfassen")
        {
            SaveRow(ActivityGrid.EditIndex, true);
        }
    }
    protected void ActivityGrid_PageIndexChanging(object sender, GridViewPageEventArgs e)
    {
        // Setting the page index before rebinding shows the new page and leaves edit mode.
        ActivityGrid.PageIndex = e.NewPageIndex;
        FillActivites(-1);
    }
    protected void calender_VisibleMonthChanged(object sender, MonthChangedEventArgs e)
    {
        // Keeps DatumPanel in the edit row visible after the postback that changes the calendar
        // month.
        GridViewRow editGridRow = ActivityGrid.Rows[ActivityGrid.EditIndex];
        Panel dialog = (Panel)editGridRow.FindControl("DatumPanel");
        dialog.Visible = true;
 
    }


}
