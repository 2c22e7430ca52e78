/*
 * Builds a filter page for project and time statistics, where the chosen statistic type decides
 * which filters are shown and which are sent to showreport.aspx. Page_Load reads the UI language
 * and four query string values and sets the labels on every request. It fills the lists and ticks
 * the date boxes only on the first request. The company, project and subproject lists form a
 * cascade: changing a selection reloads the next list from the database and resets the lists below
 * it to "All". GenerateButton_Click maps the statistic type to a report name and builds that
 * report's parameters plus the date range before redirecting.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using Renmenex.Contact;

public class Project_Overview : System.Web.UI.Page
{
    protected Renmenex.Labelling.Labelling CULabelling;
    protected int MaskLanguage;
    protected DataSet RSSource;
    protected string RubricID;
    protected string TemplateRubricID;
    protected string ObjID;
	protected string CUObjID;
	protected string PageText;
    protected string PublicFolder;
    protected HtmlHead Head1;
    protected HtmlForm Form1;
    protected HtmlGenericControl TitleLabel;
    protected HtmlTableCell Tab1;
    protected HtmlGenericControl TitlePartLabel;
    protected ValidationSummary summary;
    protected HtmlGenericControl StatisticLabel;
    protected DropDownList StatisticTypeDropDown;
    protected HtmlGenericControl ClearableList;
    protected HtmlGenericControl ClearableLabel;
    protected DropDownList ClearableDropDown;
    protected HtmlGenericControl StatusList;
    protected HtmlGenericControl StatusLabel;
    protected DropDownList StatusDropDown;
    protected HtmlGenericControl EmployeeList;
    protected HtmlGenericControl EmployeeLabel;
    protected DropDownList EmployeeDropDown;
    protected HtmlGenericControl CompanyList;
    protected HtmlGenericControl CompanyLabel;
    protected DropDownList CompanyDropDown;
    protected HtmlGenericControl ProjekteList;
    protected HtmlGenericControl ProjectLabel;
    protected DropDownList ProjekteDropDown;
    protected HtmlGenericControl SubProjectList;
    protected HtmlGenericControl SubProjectLabel;
    protected DropDownList SubProjekteDropDown;
    protected CheckBox FromCheckBox;
    protected HtmlGenericControl DateFromLabel;
    protected TextBox DatumTextBox;
    protected RangeValidator DateValidator;
    protected CompareValidator DateCompareValidator;
    protected CheckBox ToCheckBox;
    protected HtmlGenericControl DateToLabel;
    protected TextBox DateToTextBox;
    protected RangeValidator DateToValidator;
    protected HtmlGenericControl ProjectDurationList;
    protected CheckBox ProjectDurationCheckBox;
    protected HtmlGenericControl ProjectDurationLabel;
    protected TextBox ProjectDurationTextBox;
    protected HtmlGenericControl HoursLabel;
    protected RegularExpressionValidator HoursValidator;
    protected HtmlGenericControl ProjectSearchList;
    protected CheckBox ProjectSearchCheckBox;
    protected HtmlGenericControl ProjectSearchLabel;
    protected TextBox ProjectSearchTextBox;
    protected Button GenerateButton;
    protected HtmlGenericControl ContainerInfoPanel;
    
    protected void Page_Load(object sender, EventArgs e)
    {
        // The language defaults to 0 and stays 0 when reading the identity's UI language throws.
        MaskLanguage = 0;
        try
        {
            MaskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
        }
        catch
        {
        }
        CULabelling = new Renmenex.Labelling.Labelling(MaskLanguage);
        // The rid, tid, pf and oid values are stored as given and are null when the parameter is
        // absent.
        RubricID = Request.QueryString["rid"];
        TemplateRubricID = Request.QueryString["tid"];
        PublicFolder = Request.QueryString["pf"];
        CUObjID = Request.QueryString["oid"];

        // Labelling runs before the postback check, so labels and validator messages are set again
        // on every request. List contents are filled only once.
        Labelling();

        if (!IsPostBack)
        {
            InitCalendar();
            InitList();
        }
    }
    private void Labelling()
    {
        Page.Title = CULabelling.getString("RenmenexReportLabel");
        ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");

        TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
        // link
        Tab1.InnerText = CULabelling.getString("OverviewLabel");
        // title line
        TitlePartLabel.InnerText = CULabelling.getString("TimeStampLabel");
        CompanyLabel.InnerText = CULabelling.getString("CompanyLabel");
        ClearableLabel.InnerText = CULabelling.getString("ClearableLabel");
        EmployeeLabel.InnerText = CULabelling.getString("EmployeesLabel");
        StatisticLabel.InnerText = CULabelling.getString("StatisticsLabel");
        ProjectLabel.InnerText = CULabelling.getString("ProjectLabel");
        SubProjectLabel.InnerText = CULabelling.getString("SubProjectLabel");

        DateFromLabel.InnerText = CULabelling.getString("DateFromLabel");
        DateToLabel.InnerText = CULabelling.getString("DateToLabel");
        GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");
        PageText = CULabelling.getString("PageLabel");
        ClearableLabel.InnerText = CULabelling.getString("Clearable2Label");
        StatusLabel.InnerText = CULabelling.getString("StatusLabel");
        ProjectDurationLabel.InnerText = CULabelling.getString("ProjectDurationLabel");
        HoursLabel.InnerText = CULabelling.getString("HoursLabel");

        DateValidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        DateToValidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        HoursValidator.ErrorMessage = CULabelling.getString("HoursValidationErrorMessage");
        DateCompareValidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        ProjectSearchLabel.InnerText = CULabelling.getString("ProjektSuchenLabel");
    }
   
    private void InitCalendar()
    {
        // Both date boxes start ticked, so a typed date takes effect without an extra click. An
        // empty box still counts as no bound in GenerateButton_Click.
        FromCheckBox.Checked = true;
        ToCheckBox.Checked = true;
    }
    private void InitList()
    {
        // clearable field ---------------------------------
        ClearableDropDown.Items.Clear();
        // Binding to an empty string adds no items, and the list is then built by hand.
        ClearableDropDown.DataSource = "";
        ClearableDropDown.DataBind();

        // Here "All" has value "9", not "0", because "0" is the not-clearable option. The report
        // therefore receives 9, 1 or 0.
        ClearableDropDown.Items.Insert(0, new ListItem(CULabelling.getString("AllLabel"), "9"));
        ClearableDropDown.SelectedIndex = -1;
        ClearableDropDown.Items.Insert(1, new ListItem(CULabelling.getString("ClearableLabel"), "1"));
        ClearableDropDown.Items.Insert(2, new ListItem(CULabelling.getString("NoClearableLabel"), "0"));

        // Status: the report's status codes, as employee_report offers them (9 all, 0 to 2 the single statuses)
        StatusDropDown.Items.Insert(0, new ListItem(CULabelling.getString("AllLabel"), "9"));
        StatusDropDown.Items.Insert(1, new ListItem(CULabelling.getString("ProvisionallyLabel"), "0"));
        StatusDropDown.Items.Insert(2, new ListItem(CULabelling.getString("DefinitelyLabel"), "1"));
        StatusDropDown.Items.Insert(3, new ListItem(CULabelling.getString("BookedLabel"), "2"));

        // Employe/Mitarbeiter -------------------------------------
        Renmenex.ContentUpdate.Users Users = new Renmenex.ContentUpdate.Users(true);

        // Same pattern as the other bound lists: the list is cleared, bound with
        // AppendDataBoundItems, and then "All" with value "0" is put in front.
        EmployeeDropDown.Items.Clear();
        EmployeeDropDown.AppendDataBoundItems = true;
        EmployeeDropDown.DataSource = Users;
        EmployeeDropDown.DataTextField = "UserName";
        EmployeeDropDown.DataValueField = "ID";
        EmployeeDropDown.DataBind();

        EmployeeDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        EmployeeDropDown.Items[0].Value = "0";

        // The current contact is preselected. When its id can't be read or has no item,
        // FindByValue returns null, the Selected access throws, and the catch leaves no employee
        // selected.
        string strID;
        try
        {
            strID = Renmenex.ContentUpdate.Identity.ContactId.ToString();
        }
        catch
        {
            strID = "-1";
        }

        try
        {
            EmployeeDropDown.SelectedIndex = -1;
            EmployeeDropDown.Items.FindByValue(strID).Selected = true;
        }
        catch
        {
            EmployeeDropDown.SelectedIndex = -1;
        }

        // Companies / Firmen ---------------------------------------
        string strQuery;
        DataSet myDataSet;

        // The inner join lists only companies that own at least one project. DISTINCT drops the
        // repeated rows a company gets from having several projects. Ort is fetched, but only text
        // and id are bound.
        strQuery = @"SELECT DISTINCT " +
                    " NL_CONTACT.company AS text," +
                    " MAIN_PROJECT.fk_company_id AS id, " +
                    " NL_CONTACT.city AS Ort " +
                    " FROM MAIN_PROJECT INNER JOIN " +
                    " NL_CONTACT ON MAIN_PROJECT.fk_company_id = NL_CONTACT.contact_id" +
                    " ORDER BY text";

        myDataSet = Renmenex.Contact.DB.GetDataset(strQuery);
        CompanyDropDown.Items.Clear();
        CompanyDropDown.AppendDataBoundItems = true;
        CompanyDropDown.DataSource = myDataSet;
        CompanyDropDown.DataTextField = "text";
        CompanyDropDown.DataValueField = "id";
        CompanyDropDown.DataBind();

        CompanyDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        CompanyDropDown.Items[0].Value = "0";
        CompanyDropDown.SelectedIndex = -1;

        // Project / Projekte ---------------------------------------

        ProjekteDropDown.DataSource = "";
        ProjekteDropDown.DataBind();

        ProjekteDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        ProjekteDropDown.Items[0].Value = "0";
        ProjekteDropDown.SelectedIndex = -1;

        // SubProject / Unterprojekte ---------------------------------------

        SubProjekteDropDown.DataSource = "";
        SubProjekteDropDown.DataBind();

        SubProjekteDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        SubProjekteDropDown.Items[0].Value = "0";
        SubProjekteDropDown.SelectedIndex = -1;

        //Statistic Type
        StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("WorkReportLabel"));
        StatisticTypeDropDown.Items[0].Value = "0";
        StatisticTypeDropDown.Items[0].Selected = true;
        StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("WorkReportOhneKostenLabel"));
        StatisticTypeDropDown.Items[1].Value = "1";
        StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("EmployeeReportLabel"));
        StatisticTypeDropDown.Items[2].Value = "2";
        StatisticTypeDropDown.Items.Insert(3, CULabelling.getString("EmployeeReportOhneKostenLabel"));
        StatisticTypeDropDown.Items[3].Value = "3";
        StatisticTypeDropDown.Items.Insert(4, CULabelling.getString("ExpenseEmployeeReportLabel"));
        StatisticTypeDropDown.Items[4].Value = "4";
        StatisticTypeDropDown.Items.Insert(5, CULabelling.getString("ExpenseCustomerReportLabel"));
        StatisticTypeDropDown.Items[5].Value = "5";
        StatisticTypeDropDown.Items.Insert(6, CULabelling.getString("ServiceOverviewLabel"));
        StatisticTypeDropDown.Items[6].Value = "6";
        StatisticTypeDropDown.Items.Insert(7, CULabelling.getString("ProjectReportLabel"));
        StatisticTypeDropDown.Items[7].Value = "7";
    }

    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        string strReport = "";
        string strUrl = "";
        // Any value outside 1 to 7, "0" included, ends in the default re_reportlist.
        switch (StatisticTypeDropDown.SelectedValue)
        {
            case "1":
                strReport = "re_reportlist_ohne_kosten";
                break;
            case "2":
                strReport = "re_employee_report";
                break;
            case "3":
                strReport = "re_employee_report_ohne_kosten";
                break;
            case "4":
                strReport = "re_expense_employee_report";
                break;
            case "5":
                strReport = "re_expense_customer_report";
                break;
            case "6":
                strReport = "re_service_overview";
                break;
            case "7":
                strReport = "re_project_overview";
                break;
            default:
                strReport = "re_reportlist";
                break;
        }

        // Each report name falls into exactly one of the four groups below. Each group starts
        // strUrl afresh with "?report=", so the query string always begins with the report name.
        if (strReport == "re_employee_report" || strReport == "re_employee_report_ohne_kosten")
        {
            // The employee reports send user, status and a constant language of 0. They carry no
            // company or project filters.
            strUrl = "?report=" + strReport;
            // Sprache einbinden
            strUrl = strUrl + "&lang=" + 0;
            strUrl = strUrl + "&user=" + EmployeeDropDown.SelectedValue;
			strUrl = strUrl + "&status=" + StatusDropDown.SelectedValue;
		}

        if (strReport == "re_expense_employee_report")
        {
            strUrl = "?report=" + strReport;
            strUrl = strUrl + "&user=" + EmployeeDropDown.SelectedValue;
            // flag für gesamte Kostenübersucht
            strUrl = strUrl + "&customer=0";
            strUrl = strUrl + "&project=0";
            strUrl = strUrl + "&profitable=9";
			strUrl = strUrl + "&status=" + StatusDropDown.SelectedValue;
		}

        if (strReport == "re_expense_customer_report")
        {
            strUrl = "?report=" + strReport;
            strUrl = strUrl + "&user=" + EmployeeDropDown.SelectedValue;
            strUrl = strUrl + "&customer=" + CompanyDropDown.SelectedValue;
            strUrl = strUrl + "&project=" + ProjekteDropDown.SelectedValue;
            // The customer expense report sends the clearable list's value (9, 1 or 0) under the
            // name profitable.
            strUrl = strUrl + "&profitable=" + ClearableDropDown.SelectedValue;
			strUrl = strUrl + "&status=" + StatusDropDown.SelectedValue;
		}

        if (strReport == "re_reportlist" || strReport == "re_reportlist_ohne_kosten" || strReport == "re_project_overview" || strReport == "re_service_overview")
        {
            strUrl = "?report=" + strReport;
            strUrl = strUrl + "&user=" + EmployeeDropDown.SelectedValue;
            strUrl = strUrl + "&company_id=" + CompanyDropDown.SelectedValue;
            strUrl = strUrl + "&project=" + ProjekteDropDown.SelectedValue;
            strUrl = strUrl + "&subproject=" + SubProjekteDropDown.SelectedValue;
            strUrl = strUrl + "&clearable=" + ClearableDropDown.SelectedValue;
			strUrl = strUrl + "&status=" + StatusDropDown.SelectedValue;

			if (ProjectDurationCheckBox.Checked == true && ProjectDurationTextBox.Text != "")
            {
                strUrl = strUrl + "&duration=" + (Convert.ToDouble(ProjectDurationTextBox.Text) * 60);
            }
            else
            {
                strUrl = strUrl + "&duration=" + 0;
            }

            // The search text is sent as typed. An unticked or empty box sends "0".
            if (ProjectSearchCheckBox.Checked == true && ProjectSearchTextBox.Text != "")
            {
                strUrl = strUrl + "&projsearch=" + ProjectSearchTextBox.Text;
            }
            else
            {
                strUrl = strUrl + "&projsearch=" + 0;
            }
        }


        // The date bounds go as bis and von for every report type, after the report-specific part.
        // Each is "0" when its box is unticked or empty.
        if (ToCheckBox.Checked == true && DateToTextBox.Text != "")
        {
            strUrl = strUrl + "&bis=" + DateToTextBox.Text;
        }
        else
        {
            strUrl = strUrl + "&bis=" + 0;
        }

        if (FromCheckBox.Checked == true && DatumTextBox.Text != "")
        {
            strUrl = strUrl + "&von=" + DatumTextBox.Text;
        }
        else
        {
            strUrl = strUrl + "&von=" + 0;
        }

        Response.Redirect("showreport.aspx" + strUrl);
    }
   
    /// <summary>
    /// Shows only the filter rows the chosen statistic uses. Types 2, 3 and 4 hide the clearable,
    /// company, project, subproject, duration and search rows and preselect the current contact.
    /// Type 5 shows clearable, company and project but hides the rest. Types 0, 1, 6 and 7 show
    /// every row and keep the employee selection.
    /// </summary>
    protected void StatisticTypeDropDown_SelectedIndexChanged(object sender, EventArgs e)
    {
        if (StatisticTypeDropDown.SelectedItem.Value == "2" || StatisticTypeDropDown.SelectedItem.Value == "3" || StatisticTypeDropDown.SelectedItem.Value == "4")
        {
            EmployeeDropDown.SelectedIndex = -1;
            ClearableList.Visible = false;
            CompanyList.Visible = false;
            ProjekteList.Visible = false;
            SubProjectList.Visible = false;
            ProjectDurationList.Visible = false;
            ProjectSearchList.Visible = false;
            string strID;
            try
            {
                strID = Renmenex.ContentUpdate.Identity.ContactId.ToString();
            }
            catch
            {
                strID = "-1";
            }

            try
            {
                // The selection is cleared first, then the current contact is selected, so the
                // employee reports default to the user's own data. If the id has no item, no
                // employee stays selected.
                EmployeeDropDown.SelectedIndex = -1;
                EmployeeDropDown.Items.FindByValue(strID).Selected = true;
            }
            catch
            {
                EmployeeDropDown.SelectedIndex = -1;
            }
        }

        if (StatisticTypeDropDown.SelectedItem.Value == "5")
        {
            // A DropDownList with no selected item reports its first item as the selected value,
            // so after this reset the customer expense report gets the "All" employee value "0".
            EmployeeDropDown.SelectedIndex = -1;
            ClearableList.Visible = true;
            CompanyList.Visible = true;
            ProjekteList.Visible = true;
            SubProjectList.Visible = false;
            ProjectDurationList.Visible = false;
            ProjectSearchList.Visible = false;
        }

        if (StatisticTypeDropDown.SelectedItem.Value == "0" || StatisticTypeDropDown.SelectedItem.Value == "1" ||
            StatisticTypeDropDown.SelectedItem.Value == "6" || StatisticTypeDropDown.SelectedItem.Value == "7")
        {
            ClearableList.Visible = true;
            CompanyList.Visible = true;
            ProjekteList.Visible = true;
            SubProjectList.Visible = true;
            ProjectDurationList.Visible = true;
            ProjectSearchList.Visible = true;
        }
    }
   
    /// <summary>
    /// Rebuilds the project list from the company selection, where "0" leaves only "All". The
    /// subproject list is reset to "All" as well, because its old items belong to the previous
    /// project.
    /// </summary>
    protected void ProjectDropDown_SelectedIndexChanged(object sender, EventArgs e)
    {
        ProjekteDropDown.Items.Clear();
        if (CompanyDropDown.SelectedItem.Value != "0")
        {
            string strQuery;
            DataSet myDataSet;
            // The value comes from the company list's bound ids. long.Parse throws on any value
            // that is not numeric.
            long companyId = long.Parse(CompanyDropDown.SelectedItem.Value);

            strQuery = @"SELECT" +
                        " project_name AS text, " +
                        " main_project_id AS id" +
                        " FROM MAIN_PROJECT WHERE (fk_company_id = " + companyId + ")" +
                        " ORDER BY text";

            myDataSet = Renmenex.Contact.DB.GetDataset(strQuery);

            ProjekteDropDown.AppendDataBoundItems = true;
            ProjekteDropDown.DataSource = myDataSet;
            ProjekteDropDown.DataTextField = "text";
            ProjekteDropDown.DataValueField = "id";
            ProjekteDropDown.DataBind();
            ProjekteDropDown.SelectedIndex = -1;
        }
        // "All" is inserted in every case. When the company is "0", the list holds "all" alone.
        ProjekteDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        ProjekteDropDown.Items[0].Value = "0";
        ProjekteDropDown.SelectedIndex = -1;

        SubProjekteDropDown.Items.Clear();
        SubProjekteDropDown.DataSource = "";
        SubProjekteDropDown.DataBind();

        SubProjekteDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        SubProjekteDropDown.Items[0].Value = "0";
        SubProjekteDropDown.SelectedIndex = -1;
    }

    /// <summary>
    /// Rebuilds the subproject list with the same rule. "0" leaves only "All", and any other value
    /// loads that project's subprojects ordered by name, with "All" in front.
    /// </summary>
    protected void SubProjectDropDown_SelectedIndexChanged(object sender, EventArgs e)
    {
        SubProjekteDropDown.Items.Clear();
        if (ProjekteDropDown.SelectedItem.Value != "0")
        {
            string strQuery;
            DataSet myDataSet;
            long projectId = long.Parse(ProjekteDropDown.SelectedItem.Value);

            strQuery = @"SELECT" +
                        " sub_project_name AS text, " +
                        " sub_project_id AS id" +
                        " FROM SUB_PROJECT WHERE (fk_main_project_id = " + projectId + ")" +
                        " ORDER BY text";

            myDataSet = Renmenex.Contact.DB.GetDataset(strQuery);

            SubProjekteDropDown.AppendDataBoundItems = true;
            SubProjekteDropDown.DataSource = myDataSet;
            SubProjekteDropDown.DataTextField = "text";
            SubProjekteDropDown.DataValueField = "id";
            SubProjekteDropDown.DataBind();
        }

        SubProjekteDropDown.Items.Insert(0, CULabelling.getString("AllLabel"));
        SubProjekteDropDown.Items[0].Value = "0";
        SubProjekteDropDown.SelectedIndex = -1;
    }
}
