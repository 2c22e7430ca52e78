using System;
using System.Collections.Generic;
using System.Linq;
using System.Collections.Specialized;
using System.Data.SqlClient;
using Renmenex.Contact;

namespace Renmenex.Contact
{
	public class Dictionary
	{
		private StringDictionary mDictionaryEntries = null;
		private int mTableId = 0;

		//Create new dictionary with provided table ID, and fill with items
		public Dictionary(int tableId)
		{
			mTableId = tableId;
			FillDictionaryEntries();
		}

		public string Name
		{
			get
			{
				return GetDictionaryName();
			}
			set
			{
				SaveDictionaryName(value);
			}
		}

		public int ID
		{
			get
			{
				return mTableId;
			}
		}

		public StringDictionary Entries
		{
			get
			{
				return mDictionaryEntries;
			}
		}

		public void SaveEntry(string dictKey, string dictValue)
		{
			string cmdText;
			if (CountExistingLookupEntries(dictKey) > 0)
			{
				cmdText = "Update IMP_LOOKUPENTRY Set lookupvalue = @DictValue  Where fk_lookuptable_id= @TableId AND lookupkey=@DictKey";
			}
			else
			{
				cmdText = "Insert Into IMP_LOOKUPENTRY (fk_lookuptable_id , lookupkey, lookupvalue) VALUES ( @TableId, @DictKey, @DictValue ) ";
			}

			SqlParameter[] param = new SqlParameter[] { new SqlParameter("TableId", mTableId), new SqlParameter("DictKey", dictKey ?? string.Empty), new SqlParameter("DictValue", dictValue ?? string.Empty) };
			DB.ExecuteNonQuery(cmdText, param);
		}

		//Count the entries that already exist for the key
		private int CountExistingLookupEntries(string dictKey)
		{
			string cmdText = "Select Count(*) as Anz FROM  IMP_LOOKUPENTRY Where fk_lookuptable_id= @TableId AND lookupkey=@DictKey";
			SqlParameter[] param = new SqlParameter[] { new SqlParameter("TableId", mTableId), new SqlParameter("DictKey", dictKey ?? string.Empty) };
			return Convert.ToInt32(DB.ExecuteScalar(cmdText , param));
		}

		//Look up specified key, return its value if present, the default entry if not
		public string LookUp(string key)
		{
			return mDictionaryEntries.ContainsKey(key) ? mDictionaryEntries[key] : mDictionaryEntries["default"];
		}

		//Query and add entries from the database
		//Create a string dictionary with results
		private void FillDictionaryEntries()
		{
			string cmdText = "SELECT lookupentry_id, lookupkey, lookupvalue FROM  IMP_LOOKUPENTRY WHERE fk_lookuptable_id = @TableId";
			SqlParameter[] param = new SqlParameter[] { new SqlParameter("TableId", mTableId) };
			SqlDataReader dbResults = DB.ExecuteReader(cmdText, param);
			mDictionaryEntries = new StringDictionary();

			//Add new dictionary entries
			while (dbResults.Read())
			{
				mDictionaryEntries.Add(dbResults["lookupkey"].ToString(), dbResults["lookupvalue"].ToString());
			}

			dbResults.Close();
		}

		//get the name of the table from mTableId
		private string GetDictionaryName()
		{
		  SqlParameter[] param = new SqlParameter[] { new SqlParameter("TableId", mTableId) };
			string cmdText = "SELECT tablename FROM  IMP_LOOKUPTABLE  WHERE lookuptable_id = @TableId ";
			SqlDataReader dbResults = DB.ExecuteReader(cmdText,param);
			string dictName = "";

			if (dbResults.Read())
			{
				dictName = dbResults["tablename"].ToString();
			}

			dbResults.Close();

			return dictName; 
		}

		//Save the table if not exist, or Update the Name
		private void SaveDictionaryName(string dictName)
		{
			string cmdText;
			SqlParameter[] param = new SqlParameter[] { new SqlParameter("TableId", mTableId), new SqlParameter("DictName", dictName ?? string.Empty) };
			if (mTableId > 0)
			{
				//Table already exists, so only update

				cmdText = "UPDATE IMP_LOOKUPTABLE Set tablename=@DictName  WHERE lookuptable_id = @TableId";
				DB.ExecuteNonQuery(cmdText, param);
			}
			else
			{
				//Attempt to create new table
				cmdText = "INSERT INTO IMP_LOOKUPTABLE (tablename) VALUES (@DictName); SELECT @@identity as ID FROM IMP_LOOKUPTABLE  ";
				string newId = DB.ExecuteScalar(cmdText, param);
				mTableId = newId.Length > 0 ? Convert.ToInt32(newId) : 0;
			}
		}
	}
}
