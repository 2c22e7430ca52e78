/*
 * A job title entry from NL_Job; the constructor sets the table and id column for LoadableObject,
 * and ReadReader fills Jobname from the job column.
 */
using System.Data.SqlClient;
using Renmenex.ContentUpdate;

namespace Renmenex.Contact
{
	public class Job : LoadableObject
	{
		public Job()
		{
			TableName = "NL_Job";
			IdColumn = "job_id";
		}

		#region Properties
		public string Jobname { get; set; }
		#endregion

		#region overrides

		protected override void ReadReader(SqlDataReader reader)
		{
			Jobname = DBTools.ToString(reader["job"]);
		}

		#endregion
	}
}
