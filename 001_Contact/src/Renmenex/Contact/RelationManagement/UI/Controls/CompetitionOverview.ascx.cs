/*
 * Builds a table of a contact's competition results, provided the host page has set show, cid and
 * lang before this control loads. It first checks that the contact has any tickets with status 1,
 * then lists the surveys those tickets scored in, each with its localized caption. For every
 * survey it counts the participating contacts. For each ticket of this contact it then queries how
 * many tickets in the survey scored more and how many scored the same, which gives a rank and a
 * tie count. The rows collect in DTCompetitions, which is bound to dgdDelivery only when at least
 * one ticket was found.
 */
using System;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Contact.RelationManagement.UI.Controls
{
	/// <summary>
	///		Summary description for CompetitionOverview.
	/// </summary>
	public class CompetitionOverview : System.Web.UI.UserControl
	{
		#region "Variables"
		protected Renmenex.Contact.Labelling LocRM;
		protected System.Data.DataSet DSShow;
		protected System.Data.DataSet DSSurvey;
		protected System.Data.DataSet DSCount;
		protected System.Data.DataSet DSRank;
		protected System.Data.DataSet DSNumber;
		protected System.Data.DataSet DSEqual;
		protected System.Data.DataSet DSCampaignSurvey;
		protected System.Data.DataSet DSCompetitions = new System.Data.DataSet();
		protected System.Data.DataTable DTCompetitions = new System.Data.DataTable();
		protected string sqlString;
		protected string sqlStringA;
		protected string sqlStringB;
		protected string sqlStringC;
		protected string sqlStringD;
		protected string sqlStringE;
		protected string htmlStringW;
		protected string htmlStringK;
		protected int totalPoints;
		#endregion
		#region "Server UI Elements"
		protected System.Web.UI.WebControls.DataGrid dgdDelivery;
	
		#endregion

		/// <summary>
		/// Id of the survey being processed in the outer loop.
		/// </summary>
		protected int sid;
		protected int lng;
		/// <summary>
		/// Contact whose results are shown. The host page sets this together with lang, mask and
		/// show, and must do so before this control's Load; the host's own Page_Load runs first and
		/// does this.
		/// </summary>
		public int  cid;
		public int lang;
		public int mask;
		/// <summary>
		/// When false, Page_Load queries nothing and the grid stays unbound.
		/// </summary>
		public bool show;

		protected void Page_Load(object sender, System.EventArgs e)
		{
			string ln = "0";
			try{ln = Convert.ToString(lang);}
			catch{}

			LocRM = new Labelling(ln);
			string showText = "";
			if(show)
			{
				sqlString = "SELECT" ;
				sqlString += " COUNT(CP_CONTACT_TICKET.fk_contact_id) AS countShow" ;
				sqlString += " FROM NL_CONTACT INNER JOIN CP_CONTACT_TICKET ON NL_CONTACT.contact_id = CP_CONTACT_TICKET.fk_contact_id" ;
				sqlString += " WHERE (CP_CONTACT_TICKET.fk_contact_id = " + cid + ") AND status=1";
			
				DSShow = DB.GetDataset(sqlString);
				// If the contact has no status-1 tickets, nothing further is queried or bound.
				if(Convert.ToInt32(DSShow.Tables[0].Rows[0]["countShow"]) != 0)
				{
				
			
					sqlStringA = "";
					sqlStringA = "SELECT" ;
					// dbo.getPropertyByName supplies the survey caption in language lang. The
					// grouping gives one row per survey the contact took part in, in id order.
					sqlStringA = sqlStringA + " CP_SCORE.survey_id, dbo.getPropertyByName(CP_SCORE.survey_id, 'Caption', " + lang + ") AS Title" ;
					sqlStringA += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket" ;
					sqlStringA += " WHERE (CP_CONTACT_TICKET.fk_contact_id = " + cid + ") AND (status=1)";
					sqlStringA += " GROUP BY CP_SCORE.survey_id";
					sqlStringA += " ORDER BY CP_SCORE.survey_id";
				
					DSCount = DB.GetDataset(sqlStringA);
					for(int c = 0; c < DSCount.Tables[0].Rows.Count; c++)
					{
						DataColumn[] TComp = new DataColumn[5];

						TComp[0] = new DataColumn("titel");
						TComp[1] = new DataColumn("datum");
						TComp[2] = new DataColumn("punkte");
						TComp[3] = new DataColumn("rang");
						TComp[4] = new DataColumn("gleich");
						// The column set is built on every pass but added to the table only once,
						// on the first survey.
						if (DTCompetitions.Columns.Count == 0)
							DTCompetitions.Columns.AddRange(TComp);

						sid = Convert.ToInt32(DSCount.Tables[0].Rows[c]["survey_id"]);

						sqlStringD = "";
						sqlStringD = "SELECT" ;
						// Number of distinct contacts with a status-1 ticket in this survey; it is
						// shown after the survey id in the title.
						sqlStringD += " COUNT(DISTINCT CP_CONTACT_TICKET.fk_contact_id) AS number" ;
						sqlStringD += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket" ;
						sqlStringD += " WHERE (CP_SCORE.survey_id = " + Convert.ToInt32(DSCount.Tables[0].Rows[c]["survey_id"]) + ") AND (status=1)";
				
						sqlStringB = "";
						sqlStringB = "SELECT" ;
						// One row per ticket of this contact in the survey, highest total first;
						// on equal totals the earlier save time comes first.
						sqlStringB += " SUM(CP_SCORE.points) AS points, CP_SCORE.survey_id, CP_SCORE.ticket, CP_CONTACT_TICKET.saveTime" ;
						sqlStringB += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket" ;
						sqlStringB += " WHERE (CP_CONTACT_TICKET.fk_contact_id = " + cid + ") AND (CP_SCORE.survey_id = " + sid + ") AND (status=1)";
						sqlStringB += " GROUP BY CP_SCORE.survey_id, CP_SCORE.ticket, CP_CONTACT_TICKET.saveTime";
						sqlStringB += " ORDER BY SUM(CP_SCORE.points) DESC, CP_CONTACT_TICKET.saveTime";
				
						DSSurvey = DB.GetDataset(sqlStringB);
						DSNumber = DB.GetDataset(sqlStringD);
				
						int number = Convert.ToInt32(DSNumber.Tables[0].Rows[0]["number"]);
						// The title combines caption, survey id and participant count, e.g. "Quiz
						// (12/40)" for survey 12 with 40 contacts.
						showText =DSCount.Tables[0].Rows[c]["Title"].ToString() + " (" + DSCount.Tables[0].Rows[c]["survey_id"].ToString() + "/" + number +")";
					
						for(int n = 0; n < DSSurvey.Tables[0].Rows.Count; n++)
						{
							DataRow myCommonRow = DTCompetitions.NewRow();
							myCommonRow[0] = showText;
						
							int rango = n + 1; 

							sqlStringC = "SELECT" ;
							sqlStringC += " CP_CONTACT_TICKET.ticket" ;
							sqlStringC += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket" ;
							sqlStringC += " WHERE (survey_id  = " + Convert.ToInt32(DSCount.Tables[0].Rows[c]["survey_id"]) + ") AND (status=1)";
							sqlStringC += " GROUP BY CP_CONTACT_TICKET.ticket";
							// Rank is one more than the number of tickets in the survey whose
							// total is strictly higher, so tied tickets share a rank. With totals
							// 30, 25, 25 and 20, either ticket with 25 gets rank 2.
							sqlStringC += " HAVING (SUM(points) > " + Convert.ToInt32(DSSurvey.Tables[0].Rows[n]["points"]) + ")";
							DSRank = DB.GetDataset(sqlStringC);
							int rango2 = DSRank.Tables[0].Rows.Count + 1;

							sqlStringE = "SELECT" ;
							sqlStringE += " CP_CONTACT_TICKET.ticket" ;
							sqlStringE += " FROM CP_SCORE INNER JOIN CP_CONTACT_TICKET ON CP_SCORE.ticket = CP_CONTACT_TICKET.ticket" ;
							sqlStringE += " WHERE (survey_id  = " + Convert.ToInt32(DSCount.Tables[0].Rows[c]["survey_id"]) + ") AND (status=1)";
							sqlStringE += " GROUP BY CP_CONTACT_TICKET.ticket";
							// Counts tickets with exactly this total, the current ticket included.
							// In the example above a total of 25 gives 2, and an untied total
							// gives 1.
							sqlStringE += " HAVING (SUM(points) = " + Convert.ToInt32(DSSurvey.Tables[0].Rows[n]["points"]) + ")";
							DSEqual = DB.GetDataset(sqlStringE);
							int igual = DSEqual.Tables[0].Rows.Count;
					
							myCommonRow[1] = DSSurvey.Tables[0].Rows[n]["saveTime"].ToString();
							myCommonRow[2] = DSSurvey.Tables[0].Rows[n]["points"].ToString();;
							myCommonRow[3] = rango2;
							myCommonRow[4] = igual.ToString();
							DTCompetitions.Rows.Add(myCommonRow);
						}
					}
					// The table is added to the dataset only after every survey has contributed
					// its rows.
					DSCompetitions.Tables.Add(DTCompetitions);
					dgdDelivery.DataSource = DSCompetitions;
					dgdDelivery.DataBind();
				}
			}
		}	
	
		#region Web Form-Designer generierter Code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: Dieser Aufruf ist für den ASP.NET Web-Formular-Designer erforderlich.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. 
		/// Der Inhalt der Methode darf nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{    

		}
		#endregion
	}
}
