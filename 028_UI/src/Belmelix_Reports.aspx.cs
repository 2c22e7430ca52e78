/*
 * Builds a report-selection page. On each request it resolves the interface language, reads
 * query-string ids and localises every label. On the first request only, it fills the faculty,
 * professorship and year lists from recursive object-tree queries and adds the five report types.
 * Changing the report type switches which filter groups are visible. The generate button turns the
 * chosen type and filters into a query string for showreport.aspx and redirects there. The values
 * "0" to "4" that InitList gives the report types are the keys both handlers switch on, so the
 * three places must change together.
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

using Microsoft.ApplicationBlocks.Data;

using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Renmenex.Reports.UI;

public partial class Belmelix_Reports : System.Web.UI.Page
{
    /// <summary>
    /// Created in Page_Load for the resolved language and used by Labelling and InitList, so both
    /// must run after it is set.
    /// </summary>
    protected Renmenex.Labelling.Labelling CULabelling;  // Labelling

    /// <summary>
    /// Stays 0 when the identity lookup in Page_Load throws, so labels then come out in language 0.
    /// </summary>
    protected int MaskLanguage = 0;

    protected DataSet ProfessurSrc;
    protected DataSet FakultätSrc;
    protected DataSet JahrgangSrc;
    
    protected string RubricID;
    protected string TemplateRubricID;
    protected string ObjID;
    protected string CUObjID;
    protected string PageText;
    protected string PublicFolder;

    protected void Page_Load(object sender, EventArgs e)
    {
        try
        {
            // Any exception from the identity lookup is swallowed, which keeps the default
            // language 0 instead of failing the page.
            MaskLanguage = Identity.UILanguageId;
        }
        catch
        {
        }

        CULabelling = new Renmenex.Labelling.Labelling(this.MaskLanguage);

        // Each value is null when its key is missing from the query string; nothing here checks
        // them.
        RubricID = Request.QueryString["rid"];
        TemplateRubricID = Request.QueryString["tid"];
        PublicFolder = Request.QueryString["pf"];
        CUObjID = Request.QueryString["oid"];

        // Runs on every request, postbacks included, so the label text is set again each time.
        Labelling();

        // Lists and checkbox defaults are built only once. On postbacks the items and the user's
        // choices must survive from the first request, and rebuilding them here would reset the
        // selections before the click handler reads them.
        if (!Page.IsPostBack)
        {
            InitCalendar();
            InitList();
        }
    }

    /// <summary>
    /// Labelling
    /// </summary>
    private void Labelling()
    {
        Page.Title = CULabelling.getString("RenmenexReportLabel");
        this.ContainerInfoPanel.InnerText = CULabelling.getString("RenmenexReportLabel");

        this.TitleLabel.InnerText = CULabelling.getString("StatisticsLabel");
        this.Tab1.InnerText = CULabelling.getString("OverviewLabel");
        this.TitlePartLabel.InnerText = CULabelling.getString("BelmelixPubliLabel");

        this.ProfessurLabel.InnerText = CULabelling.getString("ProfessurLabel");
        this.FakultätLabel.InnerText = CULabelling.getString("FakultätLabel");
        this.StatisticLabel.InnerText = CULabelling.getString("ReportLabel");
        this.JahrgangLabel.InnerText = CULabelling.getString("YearLabel");
        this.DateFromLabel.InnerText = CULabelling.getString("YearFromLabel");
        this.DateToLabel.InnerText = CULabelling.getString("YearToLabel");

        GenerateButton.Text = CULabelling.getString("BuildStatisticsButton");

        this.PageText = CULabelling.getString("PageLabel");

        // All three date validators share one localised message.
        this.YearFromValidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        this.YearToValidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");
        this.DateCompareValidator.ErrorMessage = CULabelling.getString("DateValidationErrorMessage");

    }

    private void InitCalendar()
    {
        // Both year bounds start enabled; GenerateButton_Click sends 0 for a bound whose box is
        // unchecked.
        FromCheckBox.Checked = true;
        ToCheckBox.Checked = true;
    }

    private void InitList()
    {

        // Matches the default report type 0: ProfessurList and the two year-range groups are
        // shown, FakultätList and JahrgangList hidden. This is the same split that
        // StatisticTypeDropDown_SelectedIndexChanged applies later.
        FakultätList.Visible = false;
        JahrgangList.Visible = false;

        ProfessurList.Visible = true;
        JahrvonList.Visible = true;
        JahrbisList.Visible = true;


        // Recursive CTE: the anchor takes the children of a fixed parent object, and each
        // recursion step adds the children of rows already found, so test holds the whole subtree
        // below that parent. The final select keeps each object's non-empty property field 1 as
        // display text. The anchor's join to OBJ_PROP_VALUE can repeat an object once per property
        // row, and DISTINCT removes those repeats.
        string strSQL = @"WITH test (id)
                            AS
                            (
	                            SELECT OBJ.obj_id FROM OBJ_RELATIONS INNER JOIN OBJ ON OBJ_RELATIONS.child_obj_id = OBJ.obj_id
					                            INNER JOIN OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id 
	                            WHERE parent_obj_id = 175309 
	                            UNION ALL
	                            SELECT r.child_obj_id 
	                            FROM OBJ_RELATIONS as r JOIN test as t ON t.id = r.parent_obj_id
                            )
                            Select distinct obj_id, value FROM test INNER JOIN obj_prop_value ON test.id = obj_prop_value.obj_id
                            Where obj_prop_field_id = 1 And value != ''";

        DataSet fk = Renmenex.Contact.DB.GetDataset(strSQL);

        // Clearing first removes any items from markup, so with AppendDataBoundItems the list ends
        // up holding exactly the bound rows.
        FakultätDropDown.Items.Clear();
        FakultätDropDown.AppendDataBoundItems = true;
        FakultätDropDown.DataSource = fk;
        FakultätDropDown.DataTextField = "value";
        FakultätDropDown.DataValueField = "obj_id";
        FakultätDropDown.DataBind();


        // Same subtree walk under another fixed parent, but the bound value is not the object's
        // own id. The scalar subquery returns the parent of that object's type 1 relation, and
        // only rows whose objname is 'name' are kept. The subquery must find at most one distinct
        // parent per object, otherwise SQL Server raises an error and the page fails.
        strSQL = @"WITH test (id)
                                AS
                                (
	                            SELECT DISTINCT OBJ.obj_id FROM OBJ_RELATIONS INNER JOIN OBJ ON OBJ_RELATIONS.child_obj_id = OBJ.obj_id
                            				
	                            WHERE parent_obj_id = 175292 
	                            UNION ALL
	                            SELECT r.child_obj_id 
	                            FROM OBJ_RELATIONS as r JOIN test as t ON t.id = r.parent_obj_id
                                )
                                SELECT DISTINCT  value, (SELECT distinct parent_obj_id FROM OBJ_RELATIONS as o WHERE (type = 1) AND (child_obj_id = id)) as id
	                            FROM test	INNER JOIN OBJ_PROP_VALUE ON test.id = OBJ_PROP_VALUE.obj_id
			                            INNER JOIN OBJ_RELATIONS ON OBJ_PROP_VALUE.obj_id = OBJ_RELATIONS.child_obj_id
			                            INNER JOIN OBJ ON OBJ_PROP_VALUE.obj_id = OBJ.obj_id
	                            WHERE obj_prop_field_id = 1  AND objname= 'name' AND Value != ''";

        DataSet prof = Renmenex.Contact.DB.GetDataset(strSQL);

        ProfessurDropDown.Items.Clear();
        ProfessurDropDown.AppendDataBoundItems = true;
        ProfessurDropDown.DataSource = prof;
        ProfessurDropDown.DataTextField = "value";
        // prof_id in the redirect therefore carries that parent id, not the id of the object
        // holding the text.
        ProfessurDropDown.DataValueField = "id";
        ProfessurDropDown.DataBind();



        // Same subtree walk under a third fixed parent, sorted by text descending so the largest
        // value comes first.
        strSQL = @"WITH test (id)
                                AS
                                (
	                                SELECT OBJ.obj_id FROM OBJ_RELATIONS INNER JOIN OBJ ON OBJ_RELATIONS.child_obj_id = OBJ.obj_id
					                                INNER JOIN OBJ_PROP_VALUE ON OBJ.obj_id = OBJ_PROP_VALUE.obj_id 
	                                WHERE parent_obj_id =  175306
	                                UNION ALL
	                                SELECT r.child_obj_id 
	                                FROM OBJ_RELATIONS as r JOIN test as t ON t.id = r.parent_obj_id
                                )
                                Select distinct obj_id, value FROM test INNER JOIN obj_prop_value ON test.id = obj_prop_value.obj_id
                                Where obj_prop_field_id = 1 And value != '' ORDER BY value desc";

        DataSet jg = Renmenex.Contact.DB.GetDataset(strSQL);

        JahrgangDropDown.Items.Clear();
        JahrgangDropDown.AppendDataBoundItems = true;
        JahrgangDropDown.DataSource = jg;
        JahrgangDropDown.DataTextField = "value";
        JahrgangDropDown.DataValueField = "obj_id";
        JahrgangDropDown.DataBind();

        // Selects the second row of the descending list: with texts C, B, A the default becomes B.
        // The query must return at least two rows, otherwise this assignment throws.
        this.JahrgangDropDown.SelectedIndex = 1;



        // Inserted by position, so item i gets value "i"; these are the values
        // GenerateButton_Click and StatisticTypeDropDown_SelectedIndexChanged compare against.
        // Item 0 is preselected, matching the visibility set above.
        this.StatisticTypeDropDown.Items.Insert(0, CULabelling.getString("Belmelix_Publikationen_ReportLabel"));
        this.StatisticTypeDropDown.Items[0].Value = "0";
        this.StatisticTypeDropDown.Items[0].Selected = true;

        this.StatisticTypeDropDown.Items.Insert(1, CULabelling.getString("Belmelix_Forschungsprojekte_ReportLabel"));
        this.StatisticTypeDropDown.Items[1].Value = "1";

        this.StatisticTypeDropDown.Items.Insert(2, CULabelling.getString("Belmelix_FakultätPubli_ReportLabel"));
        this.StatisticTypeDropDown.Items[2].Value = "2";

        this.StatisticTypeDropDown.Items.Insert(3, CULabelling.getString("Belmelix_FakultätForsch_ReportLabel"));
        this.StatisticTypeDropDown.Items[3].Value = "3";

        this.StatisticTypeDropDown.Items.Insert(4, CULabelling.getString("Belmelix_Publikationen_Individualthemen_Label"));
        this.StatisticTypeDropDown.Items[4].Value = "4";

        

    }

    protected void GenerateButton_Click(object sender, EventArgs e)
    {
        string strReportType = "";
        string strUri = "";

        // Maps the list value to a report name; the faculty report names are written with ae. A
        // value outside 0 to 4 leaves the name empty, so neither branch below runs and the
        // redirect goes to showreport.aspx with no query string.
        switch (StatisticTypeDropDown.SelectedValue)
        {
            case "0":

                strReportType = "Belmelix_Publikationen_Report";

                break;
            case "1":
                strReportType = "Belmelix_Forschungsprojekte_Report";
                break;

            case "2": 
                strReportType = "Belmelix_FakultaetPubli_Report";

                break;
            case "3":
                strReportType = "Belmelix_FakultaetForsch_Report";

                break;
            case "4":
                strReportType = "Belmelix_Publikationen_Individualthemen_Report";
                break;
        }

        if (strReportType == "Belmelix_Publikationen_Report" || strReportType == "Belmelix_Forschungsprojekte_Report" || strReportType == "Belmelix_Publikationen_Individualthemen_Report")
        {
            // Person-based reports: the language is fixed at 0 whatever the interface language,
            // followed by the professorship id and the two year bounds.
            strUri = "?report=" + strReportType;
            strUri = strUri + "&lang=0";
            
            strUri = strUri + "&prof_id=" + ProfessurDropDown.SelectedValue;


            // A bound is sent only when its checkbox is ticked and its text box is not empty;
            // otherwise 0 is sent. Example: From ticked with text 10 and To unticked gives
            // &jahrbis=0&jahrvon=10.
            if (ToCheckBox.Checked && DateToTextBox.Text != "")
            {
                strUri = strUri + "&jahrbis=" + DateToTextBox.Text;
            }
            else
            {
                strUri = strUri + "&jahrbis=0";
            }

            if (FromCheckBox.Checked && DatumTextBox.Text != "")
            {
                strUri = strUri + "&jahrvon=" + DatumTextBox.Text;
            }
            else
            {
                strUri = strUri + "&jahrvon=0";
            }
            

        }

        // The two sets of report names do not overlap, so at most one branch builds the query.
        // Faculty reports send only the faculty id and the JahrgangDropDown entry.
        if (strReportType == "Belmelix_FakultaetPubli_Report" || strReportType == "Belmelix_FakultaetForsch_Report")
        {
            strUri = "?report=" + strReportType;
            strUri = strUri + "&fakultät=" + FakultätDropDown.SelectedValue;
            // SelectedItem is a ListItem whose string form is its Text, so this sends the
            // displayed text of the chosen entry, not its obj_id.
            strUri = strUri + "&jahrgang=" + JahrgangDropDown.SelectedItem;
            
        }
        
        Response.Redirect("showreport.aspx" + strUri);
    }
    protected void StatisticTypeDropDown_SelectedIndexChanged(object sender, EventArgs e)
    {
        // Values 0, 1 and 4 are the person-based reports and 2 and 3 the faculty reports, as in
        // GenerateButton_Click; any other value leaves visibility as it was.
        if (StatisticTypeDropDown.SelectedItem.Value == "0" || StatisticTypeDropDown.SelectedItem.Value == "1" || StatisticTypeDropDown.SelectedItem.Value == "4")
        {
            FakultätList.Visible = false;
            JahrgangList.Visible = false;

            ProfessurList.Visible = true;
            JahrvonList.Visible = true;
            JahrbisList.Visible = true;
        }

        if (StatisticTypeDropDown.SelectedItem.Value == "2" || StatisticTypeDropDown.SelectedItem.Value == "3")
        {
            FakultätList.Visible = true;
            JahrgangList.Visible = true;

            ProfessurList.Visible = false;
            JahrvonList.Visible = false;
            JahrbisList.Visible = false;
        }
    }
    
}
