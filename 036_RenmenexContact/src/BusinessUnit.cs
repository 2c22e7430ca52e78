/*
 * BusinessUnit holds one unit's ID, name and language. The language constructor of BusinessUnits
 * fills the list with every CR_BUSINESSUNIT row of that language; the parameterless one loads
 * nothing.
 */
using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
	public class BusinessUnit 
	{
	
		public int ID {get; set;}
		public string BusinessUnitName {get; set;}
		public int LanguageID {get; set;}
	}

	public class BusinessUnits:System.Collections.Generic.List<BusinessUnit>
	{
		public BusinessUnits()
		{
			LanguageID = 0;
		}

		public BusinessUnits(int languageID)
		{
			LanguageID = languageID;
			Load();
		}

		public int LanguageID {get; set;}
		
		private void Load()
		{
			// The language is bound as a parameter; each row becomes one BusinessUnit, and the
			// reader is closed after the last row.
			SqlDataReader r = DB.ExecuteReader("SELECT * FROM CR_BUSINESSUNIT WHERE fk_language_id = @LanguageId ",new SqlParameter("LanguageId",LanguageID));
			while (r.Read())
			{
				BusinessUnit u = new BusinessUnit();
				u.ID = DBTools.ToInt32(r["businessunit_id"]);
				u.BusinessUnitName = DBTools.ToString(r["unitname"]);
				u.LanguageID = DBTools.ToInt32(r["fk_language_id"]);
	
				Add(u); 
			}

			r.Close();
		}
		
	}
}
