/*
 * ActivityType holds one type row. ActivityTypes, a non-generic CollectionBase, loads in its
 * constructor every type of one super type and one language and stores each through its own Add.
 */
using System.Collections;
using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
	public class ActivityType 
	{
	
		public int ID {get; set;} 
		public string ActivityTypeName {get; set;}
		public int ActivitySuperType {get; set;}
		public int LanguageID {get; set;}
    }

	public class ActivityTypes:CollectionBase
	{
		public ActivityTypes()
		{
			ActivitySuperType = 0;
			LanguageID = 0;
		}

		public ActivityTypes(int activitysupertype, int languageID)
		{
			ActivitySuperType = activitysupertype;
			LanguageID = languageID;

			Load();
		}

		public int ActivitySuperType {get; set;}
		public int LanguageID {get; set;}
		
		private void Load()
		{
			// The super type is put into the text as an integer, while the language is bound as a
			// parameter. A super type with no rows leaves the collection empty.
			string sql = "SELECT * FROM CR_ActivityType WHERE super_type = " + ActivitySuperType + " AND fk_language_id = @LanguageId ";

			SqlDataReader r = DB.ExecuteReader(sql,new SqlParameter("LanguageId",LanguageID));

			while (r.Read())
			{
				ActivityType a = new ActivityType();

				a.ID = DBTools.ToInt32(r["activityType_id"]);
				a.ActivityTypeName = DBTools.ToString(r["activitytype"]);
				a.ActivitySuperType = DBTools.ToInt32(r["super_type"]);
				a.LanguageID = DBTools.ToInt32(r["fk_language_id"]);
	
				Add(a); 
			}

			r.Close();
		}
		
		public void Add(ActivityType ActivityType)
		{
			List.Add(ActivityType);
		}
	}
}
