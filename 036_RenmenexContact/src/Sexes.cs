/*
 * Maps rows of the NL_SEX table into Sex objects. The table name goes to the LoadableList base
 * constructors, and ReadReaderToObject turns each reader row into one item.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class Sexes : LoadableList<Sex>
	{
		public Sexes() : base("NL_SEX")
		{
		}

		public Sexes(int languageId, bool showAll) : base(languageId, showAll, "NL_SEX")
		{
		}

		/// <summary>
		/// Converts the current row by column name, so the query must return all six columns read
		/// here.
		/// </summary>
		protected override Sex ReadReaderToObject(SqlDataReader reader)
		{
            return new Sex()
            {
                ID = DBTools.ToInt32(reader["sex_id"]),
                LanguageID = DBTools.ToInt32(reader["fk_language_id"]),
                SexName = DBTools.ToString(reader["sex"]),
                Status = DBTools.ToInt32(reader["status"]),
                SexIdentifierID = DBTools.ToInt32(reader["fk_sexidentifier_id"]),
                Abbreviation = DBTools.ToString(reader["sex_abbr"])
            };
		}
	}
}
