/*
 * Branch reads one NL_Branch row through LoadableObject; its constructor sets the table and ID
 * column names, and ReadReader fills only Branchname. Branches passes the table name to
 * LoadableList, and in ReadReaderToObject it also fills ID, LanguageID and Status on each new
 * Branch.
 */
using System;
using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
	public class Branch : LoadableObject
	{
		public Branch() : base()
		{
			TableName = "NL_Branch";
			IdColumn = "branch_id";
		}

        public String Branchname { get; set; }

        protected override void ReadReader(SqlDataReader reader)
        {
            Branchname = DBTools.ToString(reader["branch"]);
        }
		
	}

    public class Branches : LoadableList<Branch>
	{
		public Branches() : base("NL_BRANCH")
		{
		}

		public Branches(int languageId, bool showAll) : base(languageId, showAll, "NL_BRANCH")
		{
		}

		protected override Branch ReadReaderToObject(SqlDataReader reader)
		{
			Branch branch = new Branch();
			branch.ID = DBTools.ToInt32(reader["branch_id"]);
			branch.LanguageID = DBTools.ToInt32(reader["fk_language_id"]);
			branch.Branchname = DBTools.ToString(reader["branch"]);
			branch.Status = DBTools.ToInt32(reader["status"]);

			return branch;
		}
	}

		
}
