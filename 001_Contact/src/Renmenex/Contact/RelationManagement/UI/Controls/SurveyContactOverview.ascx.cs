/*
 * Lists the surveys one contact took part in, with survey name, participation time and a detail
 * link, for the contact given by the ContactID query string. Page_Load reads the UI language, sets
 * the title, and on every request binds the repeater from the udsp_SURVEY_GetSurveysByContact
 * procedure. The ItemDataBound handler fills each header and row as it is bound. OnInit attaches
 * that handler before Page_Load binds.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using Renmenex.ContentUpdate;
using Renmenex.Labelling;

namespace Renmenex.Contact.RelationManagement.UI.Controls
{
	/// <summary>
	///		Summary description for SurveyContactOverview.
	/// </summary>
    public class SurveyContactOverview : System.Web.UI.UserControl
	{
		#region Properties

		protected Renmenex.Labelling.Labelling CULabelling;

		protected System.Web.UI.HtmlControls.HtmlAnchor TitleLink;
		protected System.Web.UI.WebControls.Repeater repSurveys;

        /// <summary>
        /// Both keep 0 until Page_Load sets them; the repeater handler reads maskLanguage when it
        /// builds the detail links.
        /// </summary>
        private int maskLanguage = 0;
        private int contactId = 0;
        private string AppURL;

		#endregion Properties

		#region Events

        protected void Page_Load(object sender, System.EventArgs e)
        {
            maskLanguage = Renmenex.ContentUpdate.Identity.UILanguageId;
            CULabelling = new Renmenex.Labelling.Labelling(maskLanguage);
			AppURL = System.Web.HttpContext.Current.Request.ApplicationPath;

            try
            {
                // A missing ContactID converts to 0, and a non-numeric one throws and is reset to
                // 0, so the procedure is then queried for contact 0.
                contactId = Convert.ToInt32(Request.QueryString["ContactID"]);
            }
            catch 
            {
                contactId = 0;
            }

            this.Labelling();
            this.LoadSurveys();
        }

		#endregion Events

		#region Functions

        #region OnInit

        /// <summary>
        /// Function to initialize the control.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnInit(EventArgs e)
		{
			base.OnInit(e);
			// Subscribing here, ahead of Page_Load, lets the handler see every item bound in
			// LoadSurveys.
			this.repSurveys.ItemDataBound += new System.Web.UI.WebControls.RepeaterItemEventHandler(this.repSurveys_ItemDataBound);
		}

        #region Repeater

        /// <summary>
        /// Function to bind the ItemDataEvent of the Repeater.
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void repSurveys_ItemDataBound(object sender, System.Web.UI.WebControls.RepeaterItemEventArgs e)
		{
            #region Result List

            // Header and data items are told apart by ItemType; other item types are left as their
            // templates render them.
            if (e.Item.ItemType == ListItemType.Header)
            {
                Label lblSurveayName = (Label)e.Item.FindControl("lblSurveyNameHeader");
                lblSurveayName.Text = this.CULabelling.getString("SurveyName");

                Label lblParticipationDate = (Label)e.Item.FindControl("lblParticipationDateHeader");
                lblParticipationDate.Text = this.CULabelling.getString("ParticipationDate");
            }
            else if (e.Item.ItemType == ListItemType.Item || e.Item.ItemType == ListItemType.AlternatingItem)
            {
                DataRow drvSurvey = ((DataRowView)e.Item.DataItem).Row;

                Label lblSurveayName = (Label)e.Item.FindControl("lblSurveyName");
                lblSurveayName.Text = drvSurvey["SurveyName"].ToString();

                Label lblParticipationDate = (Label)e.Item.FindControl("lblParticipationDate");
                // A DBNull date becomes null through as, and the label then stays empty; otherwise
                // it shows day.month.year with 24-hour time.
                DateTime? participationDate = drvSurvey["ParticipationDate"] as DateTime?;
                if (participationDate.HasValue)
                    lblParticipationDate.Text = participationDate.Value.ToString("dd.MM.yyyy HH:mm:ss");

                HtmlAnchor lnkDetail = (HtmlAnchor)e.Item.FindControl("lnkDetail");
                // Language 1 and SummaryId 42 give the onclick text OpenSurveyContactDetail(1,
                // 42);.
                lnkDetail.Attributes.Add("onclick", string.Format("OpenSurveyContactDetail({0}, {1});", this.maskLanguage, drvSurvey["SummaryId"]));
            }

            #endregion Result List
        }

        #endregion Repeater

        #endregion OnInit

        #region Labelling

        /// <summary>
		/// Sets the labellings depending on the UI language.
		/// </summary>
		private void Labelling()
		{
			this.TitleLink.InnerText = this.CULabelling.getString("Surveys");
        }

        #endregion Labelling

        #region LoadSurveys

        /// <summary>
        /// Function to load the contact relevaant surveys.
        /// </summary>
        private void LoadSurveys()
        {
            SqlParameter[] sqlParams = new SqlParameter[2];

            SqlParameter sqlParam = new SqlParameter("@ContactId", SqlDbType.Int);
            sqlParam.Value = this.contactId;
            sqlParams[0] = sqlParam;

            sqlParam = new SqlParameter("@LanguageId", SqlDbType.Int);
            sqlParam.Value = this.maskLanguage;
            sqlParams[1] = sqlParam;

            // The procedure receives the contact and language ids, and the repeater binds the
            // first table of the returned data set.
            DataSet DSSurveys = DB.GetDatasetSP("udsp_SURVEY_GetSurveysByContact", sqlParams);
            this.repSurveys.DataSource = DSSurveys;
            this.repSurveys.DataBind();
        }

        #endregion LoadSurveys

        #endregion Functions
	}
}
