/*
 * One mail format entry; Load fills only MailFormatName from NL_MailFormat by ID, leaving Status
 * and Visible as they were.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class MailFormat
	{
		#region Properties
		public int ID { get; set; }
		public string MailFormatName { get; set; }
		public int Status { get; set; }
		public bool Visible { get; set; }
		#endregion

		#region public methods

		public void Load()
		{
			// ID 0 means no record, so nothing is queried.
			if (ID != 0)
			{
				string sqlExpression = "SELECT mailformat FROM NL_MailFormat WHERE mailformat_id=" + ID;
				SqlDataReader reader = DB.ExecuteReader(sqlExpression);
				if (reader.Read())
				{
					MailFormatName = DBTools.ToString(reader["mailformat"]);
				}
				reader.Close();
			}
		}
		#endregion
	}
}
