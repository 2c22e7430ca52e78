/*
 * Maps rows of an import source onto Contact objects, using the allocation rows stored in
 * IMP_ALLOCATION for that source. The constructor loads the lookup-table names and the list of
 * hidden property names. TargetFields uses the hidden list to filter Contact's public property
 * names. StartImport reloads the allocations for the current Source, then walks every source row.
 * For each allocation it copies the allocated source column into the named Contact property,
 * translating it through a lookup Dictionary first when one is assigned. Source must be set before
 * StartImport, since its SourceTable is read without a null check.
 */
using System;
using System.Collections.Generic;
using System.Text;
using System.Data.SqlClient;
using System.Data;
using System.Reflection;

namespace Renmenex.Contact
{
	public class DataTransfer
	{
		/// <summary>
		/// Allocation rows for the current Source; both AllocationTable and StartImport refresh
		/// them on every call through fillAllocationTable.
		/// </summary>
		private DataTable mAllocationTable;
		private string[] mFields;
		private string[] dontShow;

		#region Construction

		public DataTransfer()
		{
			fillDictionaryTables();
			fillDontShow();
		}

		#endregion
		#region Properties

		/// <summary>
		/// Indexed directly by lookuptable_id; slot 0 holds "New" unless a row with id 0 exists,
		/// and ids absent from IMP_LOOKUPTABLE leave null entries.
		/// </summary>
		public string[] DictionaryTables
		{ get; private set; }
		public ImportSource Source
		{ get; set; }

		public string[] TargetFields
		{
			get
			{
				if (mFields == null)
				{
					fillTargetFields();
				}
				return mFields;
			}
		}

		public DataTable AllocationTable
		{
			get
			{
				fillAllocationTable();
				return mAllocationTable;
			}
		}

		#endregion
		#region Publics

		public int StartImport()
		{
			fillAllocationTable();
			DataTable sourceTable = Source.SourceTable;
			for (int i = 0; i < sourceTable.Rows.Count; i++)
			{
				importDataRow(sourceTable.Rows[i]);
			}
			return 0;
		}

		#endregion
		#region privates

		private void fillDictionaryTables()
		{
			int maxId = 0;
			object result = DB.ExecuteScalar("SELECT max(lookuptable_id) FROM  IMP_LOOKUPTABLE ");
			if (result != null && !(result == (object)DBNull.Value))
			{
				maxId = Convert.ToInt32(result);
			}
			// Sized maxId + 1 so each id works as an index; e.g. a max id of 5 gives six slots, 0
			// to 5, and an empty table leaves maxId at 0 with only "New" stored.
			DictionaryTables = new string[maxId + 1];
			DictionaryTables[0] = "New";
			SqlDataReader reader = DB.ExecuteReader("SELECT lookuptable_id, tablename FROM  IMP_LOOKUPTABLE ");
			while (reader.Read())
			{
				DictionaryTables[reader.GetInt32(0)] = reader.GetString(1);
			}
			reader.Close();
		}

		private void fillAllocationTable()
		{
			// Without a Source the query uses "-1", so it matches only allocation rows whose
			// fk_source_id is -1.
			string sourceId = Source != null ? Source.SourceID : "-1";
			string sql = "SELECT  alloction_id, fk_source_id, sourcefield, fk_lookuptable_id, targetfield, targetattribute FROM IMP_ALLOCATION WHERE fk_source_id = @SourceId";
			mAllocationTable = DB.GetDataset(sql, new SqlParameter("SourceId", sourceId)).Tables[0];
		}

		private void importDataRow(DataRow sourceRow)
		{
			DataRow allocation;
			string value = "";
			string targetField = "";
			string sourceField = "";
			int lookupTableId = 0;
			Dictionary dictionary;
			Contact contact = new Contact();
			for (int i = 0; i < mAllocationTable.Rows.Count; i++)
			{
				allocation = mAllocationTable.Rows[i];
				// A lookup id above zero means the raw cell text is replaced by the Dictionary's
				// translation before it is assigned.
				lookupTableId = Convert.ToInt32(allocation["fk_lookuptable_id"]);
				sourceField = allocation["sourcefield"].ToString();
				value = sourceRow[sourceField].ToString();
				targetField = allocation["targetfield"].ToString();
				if (lookupTableId > 0)
				{
					dictionary = new Dictionary(lookupTableId);
					value = dictionary.LookUp(value);
				}
				// targetattribute 0 writes the value into the Contact property named by
				// targetfield through reflection; any other value passes the target and source
				// field names to setCategoryTopicID instead of the read value.
				if (Convert.ToInt32(allocation["targetattribute"]) == 0)
				{
					contact.GetType().InvokeMember(targetField, BindingFlags.SetProperty, null, contact, new object[] { value });
				}
				else
				{
					contact.setCategoryTopicID(targetField, sourceField);
				}
			}
		}

		private void fillTargetFields()
		{
			Contact contact = new Contact();
			Type contactType = contact.GetType();
			int count = 0;
			MemberInfo[] properties = contactType.GetProperties();
			// Sized as all properties minus the hidden names plus two; slots that are not filled
			// stay null.
			string[] fields = new string[properties.Length - dontShow.Length + 2];
			foreach (MemberInfo property in properties)
			{
				if (checkProperty(property.Name))
				{
					fields[count] = property.Name;
					count++;
				}
			}
			mFields = fields;
		}

		private bool checkProperty(string propName)
		{
			bool show = true;
			// The loop ends as soon as a match clears show; the & operator still evaluates both
			// operands on each pass.
			for (int i = 0; i < dontShow.Length & show; i++)
			{
				if (dontShow[i] == propName)
				{
					show = false;
				}
			}
			return show;
		}

		private void fillDontShow()
		{
			dontShow = new string[12];
			dontShow[0] = "ActîvityList";
			dontShow[1] = "Branch";
			dontShow[2] = "Connection";
			dontShow[3] = "Employee";
			dontShow[4] = "EmployeeID";
			dontShow[5] = "JobID";
			dontShow[6] = "Job";
			dontShow[7] = "LastUserDate";
			dontShow[8] = "LastUserID";
			dontShow[9] = "OffertList";
			dontShow[10] = "Titel";
			dontShow[11] = "ContactID";
		}

		#endregion
	}
}
