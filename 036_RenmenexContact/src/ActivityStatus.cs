/*
 * ActivityState holds one status row with its name, color and language. ActivityStatus loads every
 * status of one language in its constructor and looks statuses up by ID.
 */
using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
	public class ActivityState 
	{
	
		public int ID {get; set;} 
		public string ActivityStatusName {get; set;}
		public string ActivityColor {get; set;}
		public int LanguageID {get; set;}
    }

	public class ActivityStatus:System.Collections.Generic.List<ActivityState>
	{
		/// <summary>
		/// Loads nothing; LanguageID stays 0, and Load is private, so this list stays empty.
		/// </summary>
		public ActivityStatus()
		{
			LanguageID = 0;
		}

		public ActivityStatus(int languageID)
		{
			LanguageID = languageID;
			
			Load();
		}

		public int LanguageID {get; set;}
		
		private void Load()
		{
			string sql = "SELECT * FROM CR_ActivityStatus WHERE fk_language_id = " + LanguageID;

			SqlDataReader r = DB.ExecuteReader(sql);

			while (r.Read())
			{
				ActivityState a = new ActivityState();

				a.ID = DBTools.ToInt32(r["activitystatus_id"]);
				a.ActivityStatusName = DBTools.ToString(r["statusname"]);
				a.ActivityColor = DBTools.ToString(r["color"]);
				a.LanguageID = DBTools.ToInt32(r["fk_language_id"]);
	
				Add(a); 
			}

			r.Close();
		}

		public ActivityState FindByStatus(int status)
		{
			// Linear search by ID. When nothing matches, the first loaded entry is returned, and
			// an empty list makes that index throw ArgumentOutOfRangeException.
			for(int x = 0; x < this.Count; x++)
		    {	if (this[x].ID == status)
				{
					return this[x];
				}
            }


			// return the default status;
			return this[0];
		}
	}
}
