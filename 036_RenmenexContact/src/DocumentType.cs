/*
 * Document type for one language, read from CR_DOCUMENTTYPE by ID, together with grid columns
 * taken from the master container of its named object set.
 */
namespace Renmenex.Contact
{
	public class DocumentType
	{
		#region Properties

		public int ID
		{
			get; set;
		}

		public string Caption
		{
			get; set;
		}
		public string ObjectsetName
		{
			get; set;
		}

		public int LanguageID
		{
			get; set;
		}

		public int VisibleColumns
		{
			get; set;
		}

		public Renmenex.ContentUpdate.Objects GridColumns
		{
			get; set;
		}
		#endregion

		public DocumentType()
		{
			GridColumns = new ContentUpdate.Objects();
		}

		public void Load()
		{
			// Load does nothing while ID is 0, so set ID and LanguageID before calling it.
			if (ID != 0)
			{
				string cmdText = "SELECT * FROM CR_DOCUMENTTYPE WHERE ID=" + ID + " and fk_language_id = " + LanguageID;
				System.Data.SqlClient.SqlDataReader reader = DB.ExecuteReader(cmdText);

				if (reader.Read())
				{
					Caption = DBTools.ToString(reader["caption"]);
					ObjectsetName = DBTools.ToString(reader["objectsetname"]);
					VisibleColumns = DBTools.ToInt32(reader["showfields"]);
				}
				reader.Close();
				Renmenex.ContentUpdate.ObjectSet objSet = new ContentUpdate.ObjectSet();
				objSet.LoadByName(this.ObjectsetName);
				Renmenex.ContentUpdate.Container master = objSet.GetMaster();
				int k =1;
				// Objects are indexed from 1 to Count, and only Field and DateField objects are
				// taken, up to VisibleColumns. For example, with showfields 2 and objects Field,
				// Image, DateField, Field, the first Field and the DateField are added.
				for (int i = 1; i <= master.Objects.Count; i++)
				{
					if ((master.Objects[i].ClassId == (int)ContentUpdate.CUClass.DateField || master.Objects[i].ClassId == (int)ContentUpdate.CUClass.Field) && k<=VisibleColumns)
					{
						GridColumns.Add(master.Objects[i]);
						k++;
					}
				}
			}
		}
	}
}
