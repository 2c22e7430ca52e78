/*
 * Answers a query-string lookup with coordinates. Page_Load reads ort and plz, using "none" and -1
 * when a value is missing or empty. Send then queries FILIALE_ORT_KOORDINATEN and writes each
 * matching pair whose two values are both present into the response as
 * {'coords':[{'l':...,'b':...},...]}.
 */
using System;
using System.Data;
using System.Configuration;
using System.Data.SqlClient;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;

namespace MapSearch
{
	#region Comments

	/// <summary>
	/// Codebehind File of SendCoordinates.aspx. 
	/// A JSON string will be send back to webpage.
	/// Contained information: Latituted and Longituted for the Location given in the query
	/// </summary>

	#endregion

	public class SendCoordinates : System.Web.UI.Page
	{
        #region Methods
		//-----------------------------------------------------------------------
		protected void Page_Load(object sender, EventArgs e)
		{
			string ort = "none";
			int plz = -1;

			// An absent or empty parameter keeps its marker value; a non-numeric plz makes
			// Convert.ToInt32 throw before any query runs.
			if (null != Request.QueryString["ort"] && "" != Request.QueryString["ort"])
				ort = Request.QueryString["ort"];
			if (null != Request.QueryString["plz"] && "" != Request.QueryString["plz"])
				plz = Convert.ToInt32(Request.QueryString["plz"]);

			Send(ort, plz);
		}
		//-----------------------------------------------------------------------
		public void Send(string Ort, int plz)
		{
			// These trace calls only write to the debug listener while a debugger is attached;
			// otherwise they do nothing.
			WriteDebugInfo("\nSendCoordinates - Start");

			string cmd = "SELECT t.Laengengrad, t.Breitengrad FROM FILIALE_ORT_KOORDINATEN t ";
			
			// "none" in any casing counts as no place. With ort=Ham and plz=20095 the text becomes
			// ...WHERE t.Ort LIKE @ort  AND t.PLZ = 20095, with @ort bound below to %Ham%; with
			// neither value every row is returned.
			if("none" != Ort.ToLower())
			{
				cmd = cmd + "WHERE t.Ort LIKE @ort ";
				
				if(-1 !=  plz)
					cmd = cmd + " AND t.PLZ = " + plz;
			}
			else if(-1 != plz)
			{
				cmd = cmd + "WHERE t.PLZ = " + plz;
				
				if("none" != Ort.ToLower())
					cmd = cmd + " AND t.Ort LIKE @ort ";
			}

			WriteDebugInfo("SQL: " + cmd);

			// connection object, the connection string to access the database is read from web.config
			SqlConnection conn = new SqlConnection(ConfigurationManager.AppSettings["DSN"]);

			// Opened before the try, so the finally block only ever closes a connection that did
			// open.
			conn.Open();
			try
			{
				SqlCommand comm = new SqlCommand(cmd, conn);
				if ("none" != Ort.ToLower())
					comm.Parameters.AddWithValue("@ort", "%" + Ort + "%");
				SqlDataReader reader = comm.ExecuteReader();
	
				Response.Write("{'coords':[");

				// The first written pair has no leading comma and later ones do; both numbers are
				// formatted by Convert.ToString with the current culture.
				if(reader.Read() )
				{
					if (!reader.IsDBNull(0) && !reader.IsDBNull(1))
						Response.Write("{'l':'" + Convert.ToString(reader.GetDouble(0)) + "','b':'" + Convert.ToString(reader.GetDouble(1))+ "'}");
				}
			
				while(reader.Read())
				{
					if (!reader.IsDBNull(0) && !reader.IsDBNull(1))
						Response.Write(",{'l':'" + Convert.ToString(reader.GetDouble(0)) + "','b':'" + Convert.ToString(reader.GetDouble(1))+ "'}");
				}
				Response.Write("]}");
			
				reader.Close();
			}
			catch (Exception ex) 
			{
				// Rethrows with the full ToString text of the failure as message; the finally
				// block still closes the connection first.
				throw new Exception(ex.ToString(), ex);
			}
			finally
			{
				conn.Close(); 
			}
			WriteDebugInfo("\nSendCoordinates - End");
		}
		//-----------------------------------------------------------------------
		private void WriteDebugInfo(string debugInfo)
		{
			// Establish Listener
			if (System.Diagnostics.Debugger.IsAttached)
				System.Diagnostics.Debug.WriteLine(debugInfo);
		}
        #endregion methods
    }
}
