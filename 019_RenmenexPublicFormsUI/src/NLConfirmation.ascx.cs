/*
 * Shows the confirmation text for a newsletter form and can record a confirmation tracking entry.
 * Page_Load loads labels in FormLang; a non-empty "er" query value shows only the error label,
 * otherwise the introduction and text. SaveTracking is separate from loading and is called by the
 * host.
 */
using System;
using System.Data;
using Microsoft.ApplicationBlocks.Data;
using System.Web;
using System.Web.Security;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;

namespace Renmenex.PublicForms.UI
{
	public class NLConfirmation : System.Web.UI.UserControl
	{

	#region Objects

		public int FormLang;
		public string ContactID;
		public string FormLabel;

		protected global::Renmenex.ContentUpdate.Field CULabelling;

		private Utility Utility = new Utility();

		protected System.Web.UI.WebControls.Literal intro;
		protected System.Web.UI.WebControls.Literal detail;

		#endregion

		#region Page

		protected void Page_Load(object sender, System.EventArgs e) 
		{

			CULabelling = new Renmenex.ContentUpdate.Field();
			CULabelling.LanguageCode = FormLang;
			// For example, a FormLabel of "x" loads the field set "nl_confirmation_a_x".
			CULabelling.LoadByName(string.Format("nl_confirmation_a_{0}", FormLabel));

			if (Utility.GetQueryString("er", "") != "") 
			{
				intro.Text = CULabelling.Fields["ErrorLabel"].Value;
			}
			else 
			{
				intro.Text = CULabelling.Fields["introduction"].Value;
				detail.Text = CULabelling.Fields["text"].Value;
			}

		}

		public void SaveTracking() 
		{
			
			// Any exception from the stored procedure is caught and dropped, so tracking never
			// stops the page.
			try 
			{
				string ExecString = "udsp_NL_Save_TrackingConfirmation";
				
				SqlParameter[] commandParameters = new SqlParameter[3];
				// The confirmation flag 1 and tracking type 2 are passed as strings.
				commandParameters[0] = new SqlParameter("@contactid", ContactID);
				commandParameters[1] = new SqlParameter("@confirmation", "1");
				commandParameters[2] = new SqlParameter("@trackingtype", "2");
				
				SqlHelper.ExecuteScalar(global::Renmenex.Contact.DB.Connection, CommandType.StoredProcedure, ExecString, commandParameters);
			}
			catch (Exception) 
			{
			}
			
		}

		#endregion

	}

}
