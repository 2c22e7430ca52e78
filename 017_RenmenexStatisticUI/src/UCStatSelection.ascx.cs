/*
 * Edits one statistic's title, description, notification settings, output file type and selection
 * conditions, and starts its generation. The host calls FromMain_LoadSelection, which stores the
 * id in the CurrentStatID hidden field, fills the properties, binds the selection and category
 * repeaters and emits a JavaScript list of category selections. Postbacks read the id back from
 * that field: Generate saves properties and selections, marks the statistic Running and runs
 * OutputManager.GenStat on a new thread, while Apply Category saves the category checkboxes and
 * reloads the start page. The public helpers run during repeater binding and choose each row's
 * display from its condition field id.
 */
namespace Renmenex.StatisticUI {
using System;
using System.Data;
using System.Text;
using System.Collections.Generic;
using System.Threading;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;
using System.Linq;
using System.Web;

public class StatSelection : UserControl {
    /// <summary>
    /// Created anew in every Page_Load, postbacks included, because the click handlers read texts
    /// from it after Page_Load has run.
    /// </summary>
    private Labelling CULabelling;

    protected Literal lbStatisticsSelection;
    protected Literal lbSelectionGroup;
    protected Repeater rptMainSelection;
    protected Repeater rptCategoryList;
    protected Button btnApplyCategory;
    protected Literal lbStatisticsProperties;
    protected HtmlGenericControl lbTitle;
    protected HiddenField CurrentStatID;
    protected TextBox txtStatTitle;
    protected HtmlGenericControl lbNote;
    protected TextBox txtStatNote;
    protected HtmlGenericControl OutputTypeLabel;
    protected DropDownList ddlFileType;
    protected HtmlGenericControl lbNotification;
    protected CheckBox cboSwitch;
    protected Literal lbNoticeTo;
    protected TextBox txtRecipients;
    protected Button btnGenerate;
    protected Button btnClose;
    protected Button btnReset;
    protected Literal ltOutput;
    protected Literal ltCategoryList;
    protected Literal ltLabelJavascript;

    protected void Page_Load(object sender, EventArgs e)
    {
        CULabelling = new Labelling();

        // Labels and the file type list are set only on the first request, so a postback does not
        // rebind the drop-down before the click handlers read its selected value.
        if (!IsPostBack)
        {
            txtRecipients.Attributes.Add("size", 50.ToString());

            labelling();
            loadOutputFiletype();
        }
    }

    /// <summary>
    /// Must run before this control's Generate or Apply Category buttons are used, because those
    /// handlers take the statistic id from CurrentStatID and read the repeater rows bound here.
    /// </summary>
    public void FromMain_LoadSelection(int statID)
    {
        // buffer current stat id
        CurrentStatID.Value = statID.ToString();
        loadStat(statID);

        // load selections
        DataTable dt = UtilStat.GetSelection(statID);
        rptMainSelection.DataSource = dt;
        rptMainSelection.DataBind();

        // load category selections
        rptCategoryList.DataSource = UtilStat.GetDefSelection(statID);
        rptCategoryList.DataBind();

        // Builds var categorySelectionList = [...] from rows whose ConditionField_Id is 91. A row
        // is skipped when its SelectionName equals the last one emitted, so rows A, A, B with id
        // 91 give two entries, A and B.
        if (dt != null)
        {
            string tempSelectionName = "";
            StringBuilder sb = new StringBuilder();
            foreach (DataRow dr in dt.Rows)
            {
                if (tempSelectionName != dr["SelectionName"].ToString()
                    && dr["ConditionField_Id"].ToString() == "91") // 91 category selection
                {
                    tempSelectionName = dr["SelectionName"].ToString();
                    // Every value passes through JavaScriptStringEncode, so quotes or line breaks
                    // in names cannot end the string literal.
                    sb.AppendFormat("{{ SelectionName: \"{0}\", SelectionID: \"{1}\", SelectionFunction: \"{2}\" }},",
                        HttpUtility.JavaScriptStringEncode(dr["SelectionName"].ToString()),
                        HttpUtility.JavaScriptStringEncode(dr["STAT_Data_Statistic_Selection_id"].ToString()),
                        HttpUtility.JavaScriptStringEncode(dr["FunctionName"].ToString()));
                }
            }
            sb.Insert(0, "<script> var categorySelectionList = [");
            sb.Append("];</script>");

            // Replacing ",];" drops the comma left after the last entry; with no matching rows the
            // result is an empty array.
            ltCategoryList.Text = sb.ToString().Replace(",];", "];");
        }
    }

    /// <summary>
    /// Fills the four property controls from the stored statistic; an id of 0 or an unknown id
    /// leaves them unchanged. It returns false in every case, and the caller ignores the result.
    /// </summary>
    private bool loadStat(int statID)
    {
        if (statID != 0)
        {
            Dictionary<string, object> Stat = UtilStat.LoadStat(statID);
            if (Stat.Count > 0)
            {
                txtStatTitle.Text = Stat["StatisticTitle"].ToString();
                txtStatNote.Text = Stat["StatisticDescription"].ToString();
                // DBTools.ToBoolean turns a DBNull switch into an unchecked box.
                cboSwitch.Checked = DBTools.ToBoolean(Stat["StatisticNotificationSwitch"]);
                txtRecipients.Text = Stat["StatisticNoficationAdresses"].ToString();
            }
        }

        return false;
    }

    #region Control Events
    /// <summary>
    /// If CurrentStatID does not hold a number, the handler only sets the session view.
    /// </summary>
    protected void btnGenerate_Click(object sender, EventArgs e) {
        int statID = 0;
        if (!string.IsNullOrEmpty(CurrentStatID.Value) && int.TryParse(CurrentStatID.Value, out statID))
        {
            // buffer output filename to db
            try
            {
                // The property update runs before the status check, so edits are stored even when
                // the statistic is already running. A failure is logged and shown in ltOutput, but
                // the handler continues.
                SqlParameter[] parameters = new SqlParameter[6];
                string SP = "udsp_STAT_update_stat_info";
                parameters[0] = new SqlParameter("@aStatID", statID);
                parameters[1] = new SqlParameter("@aStatName", txtStatTitle.Text);
                parameters[2] = new SqlParameter("@aStatDescription", txtStatNote.Text);
                parameters[3] = new SqlParameter("@aNotificationSwitch", cboSwitch.Checked);
                parameters[4] = new SqlParameter("@aNotificationAddress", txtRecipients.Text);
                parameters[5] = new SqlParameter("@aOutputFileType", ddlFileType.SelectedValue);

                DBExt.SpExecute(SP, parameters);
            }
            catch (Exception ex)
            {
                DevLog.Write(typeof(StatSelection).ToString(), "StatSelection.ascx.cs", "",  ex.Message);
                ltOutput.Text = "Error: " + ex.Message;
            }

            // Only a statistic that is not currently Running is started again; otherwise the user
            // gets the StatRunning popup.
            StatisticStatus status = UtilStat.CheckStatStatus(statID);
            if (status != StatisticStatus.Running)
            {
                // save selections condition
                saveSelections(false);

                // Selections are saved before the status switch and the thread start, so they are
                // stored before generation begins. If the switch fails, nothing is started and
                // only a log entry is written.
                if (UtilStat.UpdateStatStatus(statID, StatisticStatus.Running))
                {
                    // The notification texts are handed over through static members of
                    // OutputManager, and the body's [Name] placeholder is rewritten to [name].
                    OutputManager.NotificationBody = CULabelling.getString("NotificationBody").Replace("[Name]", "[name]");
                    OutputManager.NotificationSubject = CULabelling.getString("NotificationSubject");
                    // The request does not wait for the thread; the script written to ltOutput
                    // shows the success popup and navigates to the overview view of
                    // ListStats.aspx.
                    ThreadStart job = new ThreadStart(startStat);
                    Thread thread = new Thread(job);
                    thread.Start();

                    DevLog.Write(typeof(StatSelection).ToString(), "StatSelection.ascx.cs", "", "ThreadID=" + thread.ManagedThreadId);

                    string msg = string.Format("{0}<br />{1}", CULabelling.getString("CheckSucess"), CULabelling.getString("StartSucess"));
                    ltOutput.Text = string.Format(@"<script type='text/javascript'>popupWindow('{0}'); document.location='ListStats.aspx?currentView=vwListStatsOverview';</script>)", msg);
                }
                else
                {
                    DevLog.Write(typeof(StatSelection).ToString(), "StatSelection.ascx.cs", "", "failed when update stat status to running");
                }
            }
            else
            {
                DevLog.Write(typeof(StatSelection).ToString(), "StatSelection.ascx.cs", "", "stat is running");
                string msg = string.Format("{0}", CULabelling.getString("StatRunning"));
                ltOutput.Text = string.Format(@"<script type='text/javascript'>popupWindow('{0}');</script>", msg);
            }
        }

        // Set on every path through the handler, including when no id was found.
        Session["currentView"] = "vwSelection";
    }

    /// <summary>
    /// First saves text values with isIgnoreCategory true, so the root category checkboxes are not
    /// written there. It then writes each category checkbox of rptCategoryList as "1" or "0" with
    /// its value attribute, and redirects to StartPage.aspx for the same statistic.
    /// </summary>
    protected void btnApplyCategory_Click(object sender, EventArgs e) {
        saveSelections(true);

        foreach (RepeaterItem ri in rptCategoryList.Items)
        {
            CheckBox cb = ri.FindControl("chkCategoryTopicDef") as CheckBox;
            if (cb != null && cb.Checked)
            {
                int statSelectionId = 0;
                int selectedValue = 0;

                HtmlGenericControl li = ri.FindControl("chkValues") as HtmlGenericControl;
                // Ids come from the data-selection-id attribute of the chkValues element and from
                // the checkbox's Value attribute; text that does not parse leaves 0.
                int.TryParse(li.Attributes["data-selection-id"], out statSelectionId);
                int.TryParse(cb.Attributes["Value"], out selectedValue);

                UtilStat.UpdateSelection(statSelectionId, "1", selectedValue, false);
            }
            else if (cb != null)
            {
                int statSelectionId = 0;
                int selectedValue = 0;

                HtmlGenericControl li = ri.FindControl("chkValues") as HtmlGenericControl;
                int.TryParse(li.Attributes["data-selection-id"], out statSelectionId);
                int.TryParse(cb.Attributes["Value"], out selectedValue);

                UtilStat.UpdateSelection(statSelectionId, "0", selectedValue, false);
            }
        }

        Session["currentView"] = "vwSelection";
        Response.Redirect("StartPage.aspx?statid=" + CurrentStatID.Value + "&currentView=vwSelection");
    }

    /// <summary>
    /// Writes every row of rptMainSelection back through UtilStat.UpdateSelection. A row whose
    /// category checkbox is visible stores "1" or "0" with its category topic id, unless
    /// isIgnoreCategory is true; in that case it falls through to the text-value branch like any
    /// other row.
    /// </summary>
    private void saveSelections(bool isIgnoreCategory)
    {
        int statID = 0;
        foreach (RepeaterItem ri in rptMainSelection.Items)
        {
            int selID = 0;
            if (statID == 0)
            {
                HiddenField stat = ri.FindControl("statID") as HiddenField;
                int.TryParse(stat.Value, out statID);
            }

            TextBox txtvalue = ri.FindControl("selValue") as TextBox;
            HiddenField id = ri.FindControl("selID") as HiddenField;

            CheckBox cbCategoryRoot = ri.FindControl("chkCategoryTopic") as CheckBox;
            if (cbCategoryRoot.Visible && !isIgnoreCategory)
            {
                string isChecked = cbCategoryRoot.Checked ? "1" : "0";
                HiddenField categoryId = ri.FindControl("categoryTopicID") as HiddenField;

                int statSelectionId = 0;
                int categoryTopicId = 0;
                // The update is skipped unless both hidden ids parse as integers.
                if (int.TryParse(id.Value, out statSelectionId) && int.TryParse(categoryId.Value, out categoryTopicId))
                {
                    UtilStat.UpdateSelection(statSelectionId, isChecked, categoryTopicId, false);
                }
            }
            else if (txtvalue != null && id != null)
            {
                if (int.TryParse(id.Value, out selID))
                {
                    // The withCalendar class, set by txtCssOutput for field id 90 rows, makes the
                    // last UpdateSelection argument true, marking the value as a date.
                    if (txtvalue.CssClass == "withCalendar")
                        UtilStat.UpdateSelection(selID, txtvalue.Text, 0, true);
                    else
                    UtilStat.UpdateSelection(selID, txtvalue.Text, 0, false);
                }
            }
        }
    }

    /// <summary>
    /// Runs on the worker thread started by btnGenerate_Click. It reads the id from CurrentStatID
    /// and passes the site root path to OutputManager.GenStat; an id that does not parse reaches
    /// GenStat as 0.
    /// </summary>
    private void startStat() {
        int statID = 0;
        if (statID == 0) {
            int.TryParse(CurrentStatID.Value, out statID);
        }

        OutputManager.GenStat(statID, Server.MapPath("~/"));
    }
    #endregion

    #region Page Helper
    /// <summary>
    /// Text shown for a selection row. Field id 90 shows SelectionValue_Date as dd.MM.yyyy, where
    /// DBNull becomes today's date through DBTools.ToDateTime. Field id 91 shows the placeholder
    /// [Category], and any other row shows SelectionValue.
    /// </summary>
    public string txtValueOutput(object dataItem, string key)
    {
        DataRowView drv = dataItem as DataRowView;
        if (drv != null)
        {
            string f_key = drv["fk_CUB_sys_ConditionField_id"].ToString();
            if (f_key == "90")
            {
                return DBTools.ToDateTime(drv["SelectionValue_Date"]).ToString("dd.MM.yyyy");
            }
            else if (f_key == "91")
            {
                return "[Category]";
            }

            return drv["SelectionValue"].ToString();
        }

        return "";
    }

    /// <summary>
    /// Gives field id 90 rows the withCalendar class, which saveSelections later checks to save the
    /// text as a date.
    /// </summary>
    public string txtCssOutput(object dataItem)
    {
        DataRowView drv = dataItem as DataRowView;
        if (drv != null)
        {
            string key = drv["fk_CUB_sys_ConditionField_id"].ToString();
            if (key == "90")
            {
                return "withCalendar";
            }
        }

        return "";
    }

    /// <summary>
    /// This method and checkboxChecked both return true only for field id 91 rows whose
    /// SelectionValue is "1".
    /// </summary>
    public bool checkboxVisible(object dataItem)
    {
        DataRowView drv = dataItem as DataRowView;
        if (drv != null)
        {
            string key = drv["fk_CUB_sys_ConditionField_id"].ToString();
            if (key == "91")
            {
                if (drv["SelectionValue"].ToString() == "1")
                    return true;
            }
        }

        return false;
    }

    /// <summary>
    /// Hides the text box only for category rows, field id 91; anything that is not a DataRowView
    /// stays visible.
    /// </summary>
    public bool txtVisible(object dataItem)
    {
        DataRowView drv = dataItem as DataRowView;
        if (drv != null)
        {
            string key = drv["fk_CUB_sys_ConditionField_id"].ToString();
            if (key == "91")
                return false;

            return true;
        }

        return true;
    }

    public bool checkboxChecked(object dataItem)
    {
        DataRowView drv = dataItem as DataRowView;
        if (drv != null)
        {
            string key = drv["fk_CUB_sys_ConditionField_id"].ToString();
            if (key == "91")
                if (drv["SelectionValue"].ToString() == "1")
                    return true;
        }

        return false;
    }

    /// <summary>
    /// A category counts as checked when the row has any non-null SelectedCategoryTopic.
    /// </summary>
    public bool defChecked(object dataItem)
    {
        DataRowView drv = dataItem as DataRowView;
        if (drv != null && !(drv["SelectedCategoryTopic"] is DBNull)) {
            return true;
        }

        return false;
    }

    /// <summary>
    /// Builds a JavaScript object literal from the categories, categories_id and SelectionName
    /// columns; the item must be a DataRowView.
    /// </summary>
    public string checkboxJson(object dataItem)
    {
        DataRowView drv = dataItem as DataRowView;

        return string.Format(@"{{selectionName: ""{2}"", categories: ""{0}"", categories_id: ""{1}""}}",
            drv["categories"], drv["categories_id"], drv["SelectionName"]);
    }
    #endregion

    protected void btnReset_Click(object sender, EventArgs e)
    {
        // Leaves the current statistic by loading StartPage.aspx without a statid.
        Response.Redirect("StartPage.aspx");
    }

    protected void btnClose_Click(object sender, EventArgs e)
    {
        Response.Redirect("ListStats.aspx");
    }

    #region Page Helper

    private void loadOutputFiletype()
    {
        string sql = "exec udsp_STAT_Get_OutputFileType 1, @aLanguageID";
        SqlParameter[] parameters = new SqlParameter[] { new SqlParameter("@aLanguageID", UtilStat.GetLanguageID()) };
        ddlFileType.DataSource = DBExt.SqlGetDataset(sql, parameters);
        ddlFileType.DataValueField = "STAT_Code_OutputFileType_Id";
        ddlFileType.DataTextField = "Text";
        ddlFileType.DataBind();

        OutputTypeLabel.InnerText = CULabelling.getString("OutputFileType");
    }

    #endregion

    /// <summary>
    /// Writes the localized texts for client script as var labels = {Key: "text", ...}, with the
    /// replace removing the comma after the last pair; the server buttons and captions are set
    /// afterwards.
    /// </summary>
    private void labelling()
    {
        #region For javascript
        StringBuilder sbLabelJs = new StringBuilder();
        List<string> labels = new List<string>()
        {
            "Generate", "Close", "Reset", "StatisticsProperties",
            "StatisticsTitle", "DesNote", "Cancel", "And", "Or", "NoticeTo",
            "Selections", "SelectionGroup", "Apply", "SelectCats"
        };
        foreach (string label in labels)
        {
            sbLabelJs.AppendFormat("{0}: \"{1}\",\r\n", label, CULabelling.getString(label));
        }
        sbLabelJs.Insert(0, "<script>var labels = {\r\n");
        sbLabelJs.Append("}\r\n</script>");
        ltLabelJavascript.Text = sbLabelJs.ToString().Replace(",\r\n}", "}");
        #endregion

        btnClose.Text = CULabelling.getString("Close");
        btnGenerate.Text = CULabelling.getString("Generate");
        btnReset.Text = CULabelling.getString("Reset");

        lbTitle.InnerText = CULabelling.getString("StatisticsTitle");
        lbNote.InnerText = CULabelling.getString("DesNote");
        lbNotification.InnerText = CULabelling.getString("Notification");
        lbNoticeTo.Text = CULabelling.getString("NoticeTo");

        lbSelectionGroup.Text = CULabelling.getString("SelectionGroup");
        lbStatisticsSelection.Text = CULabelling.getString("StatisticsSelection");
        lbStatisticsProperties.Text = CULabelling.getString("StatisticsProperties");
    }
}
}
