/*
 * Code-behind for a user control that shows a statistic's title, description, notification
 * settings and output file type next to a list of all available rights. On the first request it
 * fills the labels from Labelling and binds the rights repeater and file-type dropdown from stored
 * procedures. When the query string carries a numeric statid, it also reads the statistic through
 * UtilStat.LoadStat. The Reset button sends the user back to StartPage.aspx.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Data.SqlClient;
using Renmenex.StatisticUI;
using Renmenex.ContentUpdate;

namespace Renmenex.StatisticUI.Tools.STAT
{
    public partial class StatRights : System.Web.UI.UserControl
    {
        Labelling CULabelling;
        protected void Page_Load(object sender, EventArgs e)
        {
            // Created on every request, postbacks included, because instance fields do not survive
            // between requests.
            CULabelling = new Labelling();
            
            if (!IsPostBack)
            {
                
                txtRecipients.Attributes.Add("size", "50");

                this.labelling();               

                int statID;
                // A missing or non-numeric statid leaves the statistic fields empty.
                if (!String.IsNullOrEmpty(Request.QueryString["statid"])
                    && int.TryParse(Request.QueryString["statid"], out statID))
                {
                    loadStat(statID);
                }

                rptAllRights.DataSource = DBExt.SpGetDataset("udsp_STAT_Get_All_Rights", null);
                rptAllRights.DataBind();

                loadOutputFiletype();
            }
        }

        private bool loadStat(int statID)
        {
            // A zero id, or an id with no matching row (LoadStat then returns an empty
            // dictionary), leaves the form untouched.
            if (statID != 0)
            {
               Dictionary<string, object> dicStat = UtilStat.LoadStat(statID);

                if (dicStat.Count > 0)
                {
                    txtStatTitle.Text = dicStat["StatisticTitle"].ToString();
                    txtStatNote.Text = dicStat["StatisticDescription"].ToString();
                    cboSwitch.Checked = DBTools.ToBoolean(dicStat["StatisticNotificationSwitch"]);
                    txtRecipients.Text = dicStat["StatisticNoficationAdresses"].ToString();
                }
            }

            return false;
        }

        protected void btnGenerate_Click(object sender, EventArgs e)
        {
           
        }

        protected void btnReset_Click(object sender, EventArgs e)
        {
            Response.Redirect("StartPage.aspx");
        }
        private void loadOutputFiletype()
        {
            // The language id is an integer from UtilStat.GetLanguageID, appended to the exec
            // text.
            string strSQL = "exec udsp_STAT_Get_OutputFileType 1, " + UtilStat.GetLanguageID().ToString();
            ddlFileType.DataSource = DBExt.SqlGetDataset(strSQL, null);
            ddlFileType.DataValueField = "STAT_Code_OutputFileType_Id";
            ddlFileType.DataTextField = "Text";
            ddlFileType.DataBind();

            // This label is set here rather than in labelling, so it is refreshed whenever the
            // file types are bound.
            OutputTypeLabel.InnerText = CULabelling.getString("OutputFileType");
        }
        private void labelling()
        {
            ltAllHeader.Text = CULabelling.getString("AvailableRights");
            ltDefineHeader.Text = CULabelling.getString("DefinedRights");
            ltUpdateSearch1.Text = CULabelling.getString("UpdateSearch");
            ltUpdateSearch2.Text = CULabelling.getString("UpdateSearch");
            ltInfo.Text = CULabelling.getString("GroupOrUserToAccess");
            lbStatisticsRights.Text = CULabelling.getString("RightsOfStat");
            btnClose.Text = CULabelling.getString("Close");
            btnGenerate.Text = CULabelling.getString("Generate");
            btnReset.Text = CULabelling.getString("Reset");
            lbTitle.InnerText = CULabelling.getString("StatisticsTitle");
            lbNote.InnerText = CULabelling.getString("DesNote");
            lbNotification.InnerText = CULabelling.getString("Notification");
            lbNoticeTo.Text = CULabelling.getString("NoticeTo");
            lbStatisticsProperties.Text = CULabelling.getString("StatisticsProperties");
        }
    }
}
