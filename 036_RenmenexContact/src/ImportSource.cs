/*
 * Describes one import source stored in IMP_SOURCE, an Excel file read through the Jet OLE DB
 * provider. Load fills the properties from the row with the matching SourceID. Save inserts a new
 * row when SourceID is empty and updates the existing row otherwise. SourceFields and SourceTable
 * open the workbook with ConnectionString and query the Range, so Path, Filename and Range must be
 * set first. Both results are cached after their first read.
 */
using System;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Data;

namespace Renmenex.Contact
{
	public class ImportSource
	{
		private string[] mFields;
		private DataTable mSourceTable;

		#region Construkction

		public ImportSource()
		{
			// An empty SourceID marks an unsaved source: Load then does nothing and Save inserts.
			SourceID = "";
		}

		public ImportSource(string sourceID)
		{
			SourceID = sourceID;
			Load();
		}
		#endregion

		public string SourceID
		{ get; set; }
		public string Filename
		{ get; set; }
		public string SourceName
		{ get; set; }
		public string Path
		{ get; set; }
		public string Status
		{ get; set; }
		public string FileType
		{ get; set; }

		public string Range
		{ get; set; }


		public string[] SourceFields
		{
			get
			{
				if (mFields == null)
				{
					mFields = loadFields();
				}
				return mFields;
			}
		}

		public DataTable SourceTable
		{ get
			{
				if (mSourceTable == null)
				{
					fillSourceTable();
				}
				return mSourceTable;
			}
		}
		public string ConnectionString
		{
			get
			{
				// Path and Filename are joined with no separator, so Path must end with a
				// directory separator; hdr=yes makes the first sheet row supply the column names.
				string conn = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + Path + Filename;
				conn += ";Extended Properties=\"Excel 8.0;hdr=yes;\"";
				return conn;
			}
		}

		#region Publics

		public void Load()
		{
			if (SourceID != "")
			{
				string sql = "SELECT filename, filetype, sourcepath, sourcename, status, range, source_id FROM IMP_SOURCE WHERE source_id = @SourceId";
				DataSet dsSource = DB.GetDataset(sql, new SqlParameter("SourceId", SourceID));
				// When no row is found, every property is cleared to an empty string rather than
				// keeping its old value.
				if (dsSource.Tables.Count > 0 && dsSource.Tables[0].Rows.Count > 0)
				{
					DataRow row = dsSource.Tables[0].Rows[0];
					SourceName = row["sourcename"].ToString();
					Filename = row["filename"].ToString();
					Path = row["sourcepath"].ToString();
					Status = row["status"].ToString();
					FileType = row["filetype"].ToString();
					Range = row["range"].ToString();
				}
				else
				{
					SourceName = "";
					Filename = "";
					Path = "";
					Status = "";
					FileType = "";
					Range = "";
				}
			}
		}

		public void Save()
		{
			string sqlExpress;
			if (string.IsNullOrEmpty(SourceID))
			{
				sqlExpress = " INSERT INTO IMP_SOURCE (filename, filetype, sourcepath, sourcename, status, range) " +
								"VALUES (@Filename, @FileType, @Path, @SourceName, @Status, @Range)";
			}
			else
			{
				sqlExpress = " UPDATE IMP_SOURCE SET " + 
					" filename = @Filename, filetype = @FileType, sourcepath = @Path, sourcename = @SourceName, status = @Status, range = @Range" +
						 " WHERE source_id = @SourceID";
			}

			// One parameter set serves both statements, and the insert simply leaves @SourceID
			// unused; null properties are sent as empty strings.
			SqlParameter[] paramArr =
			{
				new SqlParameter("@Filename", Filename ?? ""),
				new SqlParameter("@FileType", FileType ?? ""),
				new SqlParameter("@Path", Path ?? ""),
				new SqlParameter("@SourceName", SourceName ?? ""),
				new SqlParameter("@Status", Status ?? ""),
				new SqlParameter("@Range", Range ?? ""),
				new SqlParameter("@SourceID", SourceID ?? "")
			};
			DB.ExecuteNonQuery(sqlExpress, paramArr);		
		}

		#endregion
		#region privates
		
		private void fillSourceTable()
		{
			// Range is inserted as the FROM target of the Excel query.
			string csql = @"Select * From " + Range;
			DataSet excelData = new DataSet();
			OleDbConnection xlsConnect = new OleDbConnection(ConnectionString);
			OleDbDataAdapter mySqlAdapter = new OleDbDataAdapter(csql, xlsConnect);
			// Fill opens and closes the connection itself; only the first table of the result is
			// kept.
			mySqlAdapter.Fill(excelData);
			mSourceTable = excelData.Tables[0];
		}

		private string[] loadFields()
		{
			string[] fields = null;
			OleDbConnection xlsConnect = new OleDbConnection(ConnectionString);
			OleDbCommand cmd = new OleDbCommand("Select * From " + Range, xlsConnect);
			xlsConnect.Open();

			OleDbDataReader reader = cmd.ExecuteReader();

			if (reader != null)
			{
				// Only the column names are read; the reader is closed without reading any data
				// row.
				fields = new string[reader.FieldCount];
				for (int i = 0; i < reader.FieldCount; i++)
				{
					fields[i] = reader.GetName(i);
				}
				reader.Close();
			}
			xlsConnect.Close();

			return fields;
		}

		#endregion
	}
}
