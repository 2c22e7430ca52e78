/*
 * For the contact in cid, lists one grid row per scored survey ticket, showing the survey's
 * localized title and the ticket's save time. The host sets cid, lang and show before Page_Load
 * runs. When show is true and the contact has at least one ticket with status 0, the control finds
 * the surveys scored under those tickets. For each survey it counts the distinct contacts who took
 * it and fetches this contact's own tickets. The rows go into DTSurveys, which is added to
 * DSSurveys and bound to dgdDelivery; in every other case the grid is never bound.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web.UI;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Contact.RelationManagement.UI.Controls
{
	/// <summary>
	///		Summary description for SurveyOverview.
	/// </summary>
	public class SurveyOverview : System.Web.UI.UserControl
	{
        protected Labelling LocRM;
        protected System.Data.DataSet DSShow;
        protected System.Data.DataSet DSSurvey;
        protected System.Data.DataSet DSCount;
        protected System.Data.DataSet DSRank;
        protected System.Data.DataSet DSNumber;
        protected System.Data.DataSet DSEqual;
        protected System.Data.DataSet DSCampaignSurvey;

        protected DataSet DSSurveys = new DataSet();
        protected DataTable DTSurveys = new DataTable();

        protected string sqlString;
        protected string sqlStringA;
        protected string sqlStringB;
        protected string sqlStringC;
        protected string sqlStringD;
        protected string sqlStringE;
        protected string htmlStringW;
        protected string htmlStringK;
        protected int totalPoints;
        protected int sid;
        protected int lng;
        public int cid;
        public int lang;
        public int mask;
        public bool show;
        protected System.Web.UI.WebControls.DataGrid dgdDelivery;

        protected void Page_Load(object sender, System.EventArgs e)
        {
            string language_id = "0";
            string titel = "";
            try
            {
                // When the host leaves lang unset, it is 0 and the labelling uses language "0".
                language_id = Convert.ToString(this.lang);
            }
            catch
            { }
            LocRM = new Labelling(language_id);
            if (this.show) // show=1
            {
                sqlString = "SELECT";
                sqlString += " COUNT(CP_CONTACT_TICKET.fk_contact_id) AS countShow";
                sqlString += " FROM NL_CONTACT INNER JOIN CP_CONTACT_TICKET ON NL_CONTACT.contact_id = CP_CONTACT_TICKET.fk_contact_id";
                sqlString += " WHERE (CP_CONTACT_TICKET.fk_contact_id = " + this.cid + ") AND status=0"; // wich contact has been send this campaign
                this.DSShow = DB.GetDataset(sqlString);
                // COUNT always returns exactly one row, so Rows[0] exists even for a contact with
                // no tickets.
                if (Convert.ToInt32(this.DSShow.Tables[0].Rows[0]["countShow"]) != 0) //the contact has got a content
                {
                    sqlStringA = "";
                    sqlStringA = "SELECT";
                    // The title is the Caption property in language lang from
                    // dbo.getPropertyByName; grouping by survey_id gives one row per survey, in id
                    // order.
                    sqlStringA += " CP_SCORE.survey_id, dbo.getPropertyByName(CP_SCORE.survey_id, 'Caption', " + this.lang + ") AS Title";
                    sqlStringA += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket";
                    sqlStringA += " WHERE (CP_CONTACT_TICKET.fk_contact_id = " + this.cid + ") AND (status=0)";
                    sqlStringA += " GROUP BY CP_SCORE.survey_id";
                    sqlStringA += " ORDER BY CP_SCORE.survey_id";
                    this.DSCount = DB.GetDataset(sqlStringA);

                    DataColumn[] dtCol = new DataColumn[2];
                    dtCol[0] = new DataColumn("titel"); dtCol[1] = new DataColumn("datum");
                    // DTSurveys is created with each control instance, so these two columns are
                    // added once per request.
                    this.DTSurveys.Columns.AddRange(dtCol);

                    for (int i = 0; i < this.DSCount.Tables[0].Rows.Count; i++)
                    {

                        this.sid = Convert.ToInt32(this.DSCount.Tables[0].Rows[i]["survey_id"]);

                        this.sqlStringD = "";
                        this.sqlStringD = "SELECT";
                        // This counts every contact with a status 0 ticket scored for this survey,
                        // not only cid.
                        this.sqlStringD += " COUNT(DISTINCT CP_CONTACT_TICKET.fk_contact_id) AS number";
                        this.sqlStringD += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket";
                        this.sqlStringD += " WHERE (CP_SCORE.survey_id = " + Convert.ToInt32(this.DSCount.Tables[0].Rows[i]["survey_id"]) + ") AND (status=0)";

                        this.sqlStringB = "";
                        this.sqlStringB = "SELECT";
                        // This returns one row per ticket of this contact for this survey, highest
                        // summed points first and ties by earlier save time.
                        this.sqlStringB += " SUM(CP_SCORE.points) AS points, CP_SCORE.survey_id, CP_SCORE.ticket, CP_CONTACT_TICKET.saveTime";
                        this.sqlStringB += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket";
                        this.sqlStringB += " WHERE (CP_CONTACT_TICKET.fk_contact_id = " + this.cid + ") AND (CP_SCORE.survey_id = " + this.sid + ") AND (status=0)";
                        this.sqlStringB += " GROUP BY CP_SCORE.survey_id, CP_SCORE.ticket, CP_CONTACT_TICKET.saveTime";
                        this.sqlStringB += " ORDER BY SUM(CP_SCORE.points) DESC, CP_CONTACT_TICKET.saveTime";
                        this.DSSurvey = DB.GetDataset(sqlStringB);
                        
                        this.DSNumber = DB.GetDataset(sqlStringD);
                        
                        // COUNT returns a single row. A title "Feedback" for survey 7 taken by 12
                        // contacts gives "Feedback (7/12)".
                        int number = Convert.ToInt32(this.DSNumber.Tables[0].Rows[0]["number"]);
                        titel = this.DSCount.Tables[0].Rows[i]["Title"].ToString() + " (" + this.DSCount.Tables[0].Rows[i]["survey_id"].ToString() + "/" + number + ")";

                        // Every ticket adds its own row with the same title, so a survey taken
                        // three times appears three times, differing only in save time.
                        for (int t = 0; t < this.DSSurvey.Tables[0].Rows.Count; t++)
                        {
                            DataRow dr = this.DTSurveys.NewRow();
                            dr[0] = titel;
                            dr[1] = this.DSSurvey.Tables[0].Rows[t]["saveTime"].ToString();
                            this.DTSurveys.Rows.Add(dr);
                        }
                    }
                    // The table reaches the grid only through DSSurveys; if no surveys are found,
                    // an empty table with the two columns is still bound.
                    this.DSSurveys.Tables.Add(this.DTSurveys);
                    this.dgdDelivery.DataSource = this.DSSurveys;
                    this.dgdDelivery.DataBind();
                }
            }
        }

        #region Web Form Designer generated code
        protected override void OnInit(EventArgs e)
        {
            //
            // CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
            //
            InitializeComponent();
            base.OnInit(e);
        }

        /// <summary>
        ///		Erforderliche Methode für die Designerunterstützung. Der Inhalt dieser Methode darf nicht
        ///		mit dem Code-Editor geändert werden.
        /// </summary>
        private void InitializeComponent()
        {
        }
        #endregion


    }
}
