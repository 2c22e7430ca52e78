/*
 * List of Job entries from NL_JOB, built either with the base defaults or for one language with a
 * show-all flag; ReadReaderToObject builds each Job from one reader row.
 */
using System.Data.SqlClient;


namespace Renmenex.Contact
{
	public class Jobs : LoadableList<Job>
	{
		#region	Constructors

		public Jobs() : base("NL_JOB") { }
		public Jobs(int languageId, bool showAll)
			: base(languageId, showAll, "NL_JOB") { }

		#endregion

		#region Overrides

		protected override Job ReadReaderToObject(SqlDataReader reader)
		{
			Job job = new Job();
			job.ID = DBTools.ToInt32(reader["job_id"]);
			job.LanguageID = DBTools.ToInt32(reader["fk_language_id"]);
			job.Jobname = DBTools.ToString(reader["job"]);
			job.Status = DBTools.ToInt32(reader["status"]);
			return job;
		}

		#endregion
	}
}
