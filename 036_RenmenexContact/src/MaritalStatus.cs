/*
 * One marital status entry; the constructor sets the table and id column for LoadableObject, and
 * ReadReader fills the name from marital_status.
 */
using System.Data.SqlClient;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact
{
	public class MaritalStatus : LoadableObject
	{
		public MaritalStatus()
		{
			TableName = "NL_MaritalStatus";
			IdColumn = "marital_status_id";
		}

		#region Properties
		
		public string MaritalStatusName { get; set; }

		#endregion

		#region overrides

		protected override void ReadReader(SqlDataReader reader)
		{
			MaritalStatusName = DBTools.ToString(reader["marital_status"]);
		}

		#endregion
	}
}
