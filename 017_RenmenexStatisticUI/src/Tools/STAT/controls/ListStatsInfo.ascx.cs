/*
 * Renders a read-only detail panel for one statistic row handed in by a parent list control. Field
 * values go into labelled list items, and the statistic's saved selections are fetched and
 * rendered as an HTML list. The parent must assign DataRow before this control's Page_Load runs,
 * because Page_Load reads it once and does nothing when it is null. Page_Load first fills the
 * captions through Labelling. When the id column parses as an integer, it then calls GetSelection,
 * which queries the selection procedure in the current content language and writes markup into the
 * liSelection literal.
 */
using System;
using System.Linq;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using System.Data;
using Renmenex.ContentUpdate;
using System.Text;

namespace Renmenex.StatisticUI.Tools.STAT.controls
{
    public partial class ListStatsInfo : System.Web.UI.UserControl
    {
        /// <summary>
        /// Row this panel displays, set through DataRow and read only in Page_Load; while it is
        /// null the control renders its markup with neither captions nor values.
        /// </summary>
        private DataRowView _dataRow;
        private Labelling CULabelling;

        #region Events

        protected void Page_Load(object sender, EventArgs e)
        {
            if (_dataRow != null)
            {
                Labelling();
                // The id drives three outputs: the selection list (only when it parses as an int),
                // the data-id attribute on divInfo and the visible number. Text that is not an
                // integer still appears as attribute and number, just without selections.
                if (_dataRow.Row["STAT_Data_Statistic_Id"] != DBNull.Value)
                {
                    int statsId = 0;
                    if (int.TryParse(_dataRow.Row["STAT_Data_Statistic_Id"].ToString(), out statsId))
                    {
                        GetSelection(statsId);
                    }
                    divInfo.Attributes.Add("data-id", _dataRow.Row["STAT_Data_Statistic_Id"].ToString());
                    liId.InnerHtml = _dataRow.Row["STAT_Data_Statistic_Id"].ToString();
                }

                // Text columns are HTML-encoded because they are written into InnerHtml.
                if (_dataRow.Row["StatisticName"] != DBNull.Value)
                    liStatsName.InnerHtml = HttpUtility.HtmlEncode(_dataRow.Row["StatisticName"].ToString());
                if (_dataRow.Row["StatisicGroup"] != DBNull.Value)
                    liStatsGroup.InnerHtml = HttpUtility.HtmlEncode(_dataRow.Row["StatisicGroup"].ToString());
                if (_dataRow.Row["StatisticTitle"] != DBNull.Value)
                    liStatsTitle.InnerHtml = HttpUtility.HtmlEncode(_dataRow.Row["StatisticTitle"].ToString());
                if (_dataRow.Row["StatisticDescription"] != DBNull.Value)
                    liStatsDescription.InnerHtml = HttpUtility.HtmlEncode(_dataRow.Row["StatisticDescription"].ToString());
                if (_dataRow.Row["Creator"] != DBNull.Value)
                    liStartedBy.InnerHtml = HttpUtility.HtmlEncode(_dataRow.Row["Creator"].ToString());
                // A date whose year is 1900 or earlier counts as no date and leaves the item
                // empty; a later date is shown as the column's own string form, not reformatted
                // from d.
                if (_dataRow.Row["Date_Start"] != DBNull.Value)
                {
                    DateTime d = DateTime.Parse(_dataRow.Row["Date_Start"].ToString());

                    if (d.Year > 1900)
                    {
                        liStartedDate.InnerHtml = _dataRow.Row["Date_Start"].ToString();
                    }
                }
                // Same 1900 cutoff as for the start date.
                if (_dataRow.Row["Date_End"] != DBNull.Value)
                {
                    DateTime dateEnd = DateTime.Parse(_dataRow.Row["Date_End"].ToString());
                    if (dateEnd.Year > 1900)
                    {
                        liEndDate.InnerHtml = _dataRow.Row["Date_End"].ToString();
                    }
                }
            }
        }

        /// <summary>
        /// Sets the fixed captions by key through the Labelling text lookup; a new Labelling
        /// instance is created on each call.
        /// </summary>
        private void Labelling()
        {
            CULabelling = new Labelling();

            lblId.InnerText = CULabelling.getString("No");
            lblStatsName.InnerText = CULabelling.getString("StatisticsName");
            lblStatsGroup.InnerText = CULabelling.getString("StatisticsGroup");
            lblStatsTitle.InnerText = CULabelling.getString("StatisticsTitle");
            lblStatsDescription.InnerText = CULabelling.getString("DesNote");
            lblStartedBy.InnerText = CULabelling.getString("StartedBy");
            lblStartedDate.InnerText = CULabelling.getString("StartedAt");
            lblEndDate.InnerText = CULabelling.getString("FeritgestelltOn");
            h2Selection.InnerText = CULabelling.getString("Selections");
        }

        #endregion

        #region Function

        /// <summary>
        /// Must be assigned before the control joins the page, since Page_Load only sees the value
        /// present when it runs.
        /// </summary>
        public DataRowView DataRow
        {
            get
            {
                return _dataRow;
            }
            set
            {
                _dataRow = value;
            }
        }

        /// <summary>
        /// Builds the selection list as raw HTML for liSelection. When the procedure returns no
        /// table, nothing is written and the literal keeps its markup text.
        /// </summary>
        private void GetSelection(int statsId)
        {
            SqlParameter[] prms = new SqlParameter[2] { 
                new SqlParameter("@stat_id",statsId)
                ,new SqlParameter("@lang_id",Renmenex.ContentUpdate.Identity.ContentLanguageId)
            };

            string sql = @"udsp_STAT_GetSelections";

            DataSet ds = DB.GetDataset(sql, prms);
            if (ds.Tables.Count > 0)
            {
                StringBuilder sbLi = new StringBuilder();
                sbLi.AppendLine("<ul>");

                // Keeps CategoryTopicsList rows only when SelectionValue is '1', plus every row of
                // another condition field, ordered by ConditionField_id; the label grouping below
                // depends on that order.
                DataRow[] selects = ds.Tables[0].Select("(ConditionField='CategoryTopicsList' AND SelectionValue='1') OR ConditionField <> 'CategoryTopicsList'", "ConditionField_id ASC");

                string previousStr = string.Empty;
                string currentStr = string.Empty;
                string rcontent = string.Empty;

                // A label is printed only when SelectionName differs from the previous row's, so
                // names A, A, B render as A, a blank (&nbsp;), B. The comparison uses raw names,
                // while the output uses the encoded one.
                foreach (DataRow row in selects)
                {
                    if (previousStr != row["SelectionName"].ToString())
                    {
                        currentStr = HttpUtility.HtmlEncode(row["SelectionName"].ToString());
                    }
                    else
                    {
                        currentStr = "&nbsp;";
                    }
                    previousStr = row["SelectionName"].ToString();
                    // Ordinary conditions show SelectionValue; category rows show TopicName
                    // instead, since their value is only the '1' flag used in the filter above.
                    if (row["ConditionField"].ToString() != "CategoryTopicsList")
                    {
                        rcontent = row["SelectionValue"].ToString();

                        // Date values arrive as yyyy.MM.dd and are shown as dd.MM.yyyy; a value
                        // not in that exact form is shown unchanged.
                        if (row["TypeName"].ToString().ToLower() == "date")
                        {
                            DateTime d = DateTime.Now;
                            if (DateTime.TryParseExact(rcontent, "yyyy.MM.dd", null, System.Globalization.DateTimeStyles.None, out d))
                                rcontent = d.ToString("dd.MM.yyyy");
                        }
                    }
                    else
                    {
                        rcontent = row["TopicName"].ToString();
                    }
                    sbLi.AppendLine("<li>");
                    // currentStr is already encoded or is &nbsp;, so only the content is encoded
                    // here.
                    sbLi.AppendFormat("<label>{0}</label><div>{1}</div>",currentStr, HttpUtility.HtmlEncode(rcontent));
                    
                    sbLi.AppendLine("</li>");
                }

                sbLi.AppendLine("</ul>");
                liSelection.Text = sbLi.ToString();
            }
        }

        #endregion
    }
}
