/*
 * List of every document type for LanguageID, which defaults to 0. Each type gets its grid columns
 * by the same Field/DateField and showfields rule as DocumentType.Load.
 */
using System.Collections.Generic;

namespace Renmenex.Contact
{
	public class DocumentTypes : List<DocumentType>
	{
		#region Properties

		public int LanguageID
		{
			get; set;
		}

		#endregion

		public DocumentTypes()
		{
			LanguageID = 0;
		}

		public void Load()
		{
			//Einstellungen fuer columns laden 
			string cmdText = "SELECT * FROM CR_DOCUMENTTYPE WHERE fk_language_id = " + LanguageID;
			System.Data.SqlClient.SqlDataReader reader = DB.ExecuteReader(cmdText);

			while (reader.Read())
			{
				DocumentType type = new DocumentType();
				type.ID = DBTools.ToInt32(reader["ID"].ToString());
				type.Caption = DBTools.ToString(reader["caption"]);
				type.ObjectsetName = DBTools.ToString(reader["objectsetname"]);
				type.VisibleColumns = DBTools.ToInt32(reader["showfields"]);
				// The type is added before its columns are filled; since the list holds the same
				// object, it sees the columns added below.
				this.Add(type);

				// Each row loads its own object set by name, so n types cost n object-set loads in
				// addition to the one query.
				Renmenex.ContentUpdate.ObjectSet objSet = new ContentUpdate.ObjectSet();
				objSet.LoadByName(type.ObjectsetName);
				Renmenex.ContentUpdate.Container master = objSet.GetMaster();
				int k = 1;
				for (int i = 1; i <= master.Objects.Count; i++)
				{
					if ((master.Objects[i].ClassId == (int)ContentUpdate.CUClass.DateField || master.Objects[i].ClassId == (int)ContentUpdate.CUClass.Field) && k <= type.VisibleColumns)
					{
						type.GridColumns.Add(master.Objects[i]);
						k++;
					}
				}
			}
			reader.Close();
		}
	}
}
