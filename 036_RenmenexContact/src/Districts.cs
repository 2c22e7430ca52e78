namespace Renmenex.Contact
{
	/// <summary>
	/// List of districts from NL_DISTRICT. Both constructors pass an ORDER BY district clause, and
	/// the second also passes a language id and a showAll flag.
	/// </summary>
	public class Districts : LoadableList<District>
	{
		public Districts()
   : base("NL_DISTRICT", " ORDER BY district")
		{
		}

		public Districts(int languageID, bool showAll)
   : base(languageID, showAll, "NL_DISTRICT", " ORDER BY district")
		{
		}

		#region ILoadableList<District> Member

		/// <summary>
		/// Builds a District from the current row; DBNull id, language or status read as 0.
		/// </summary>
		protected override District ReadReaderToObject(System.Data.SqlClient.SqlDataReader reader)
		{
			return new District()
   {
				ID = DBTools.ToInt32(reader["district_id"]),
				LanguageID = DBTools.ToInt32(reader["fk_language_id"]),
				DistrictName = DBTools.ToString(reader["district"]),
				Status = DBTools.ToInt32(reader["status"])
			};
		}

		#endregion Member
	}
}
