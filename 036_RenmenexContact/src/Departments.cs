namespace Renmenex.Contact
{
	/// <summary>
	/// List of departments from NL_DEPARTEMENT. The second constructor also passes a language id
	/// and a showAll flag to the base class.
	/// </summary>
	public class Departments : LoadableList<Department>
	{
		public Departments()
   : base("NL_DEPARTEMENT")
		{
		}

		public Departments(int languageId, bool showAll)
   : base(languageId, showAll, "NL_DEPARTEMENT")
		{
		}

		#region ILoadableList<Department> Member

		/// <summary>
		/// Builds a Department from the current row; DBNull id, language or status read as 0, and a
		/// DBNull name reads as "".
		/// </summary>
		protected override Department ReadReaderToObject(System.Data.SqlClient.SqlDataReader reader)
		{
			return new Department()
   {
				ID = DBTools.ToInt32(reader["departement_id"]),
				LanguageID = DBTools.ToInt32(reader["fk_language_id"]),
				DepartmentName = DBTools.ToString(reader["departement"]),
				Status = DBTools.ToInt32(reader["status"])
			};
		}

		#endregion Member
	}
}
