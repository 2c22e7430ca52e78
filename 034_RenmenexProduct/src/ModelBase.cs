/*
 * Holds the created and modified dates, the contact ids and the hide flag shared by the product
 * models. It also holds the command, reader and connection that each subclass assigns during a
 * database call. Subclasses create cmd and reader first. The helpers here then bind the shared
 * values as parameters, read them back from the current row, or check and close the reader.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Product
{
	public class ModelBase
	{
		
		protected DateTime mdate_Modified = DateTime.Today;
		protected DateTime mdate_Created = DateTime.Today;
		protected bool mhide = false;
		protected int mfk_Contact_Id_Modified;
		protected int mfk_Contact_Id_Created;

		protected SqlCommand cmd;
		protected SqlDataReader reader;
		protected SqlConnection conn;

		public DateTime __date_Modified
		{
			get { return mdate_Modified; }
			set { mdate_Modified = value; }
		}

		public int __fk_Contact_Id_Modified
		{
			get { return mfk_Contact_Id_Modified; }
			set { mfk_Contact_Id_Modified = value; }
		}

		public DateTime __date_Created
		{
			get { return mdate_Created; }
			set { mdate_Created = value; }
		}
		public int __fk_Contact_Id_Created
		{
			get { return mfk_Contact_Id_Created; }
			set { mfk_Contact_Id_Created = value; }
		}

		public bool __hide
		{
			get { return mhide; }
			set { mhide = value; }
		}

		protected void parameterizeCommonInfo()
		{
			// Does nothing until a command with text exists.
			if (cmd != null && cmd.CommandText != "")
			{
                Utility.AddParam(this.cmd, "fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);
                Utility.AddParam(this.cmd, "fk_Contact_Id_Created", SqlDbType.Int, mfk_Contact_Id_Created);
                Utility.AddParam(this.cmd, "@hide", SqlDbType.Int, mhide);
			}
		}
		protected void readCommon()
		{
			// Needs reader already advanced onto a row.
			mdate_Modified = Utility.ToDateTime(reader["date_Modified"]);
			mfk_Contact_Id_Modified = Utility.ToInt32(reader["fk_Contact_Id_Modified"]);
			mdate_Created = Utility.ToDateTime(reader["date_Created"]);
			mfk_Contact_Id_Created = Utility.ToInt32(reader["fk_Contact_Id_Created"]);
			mhide = Utility.ToBoolean(reader["hide"]);
		}

		protected bool isReaderClosed()
		{
			// A null reader counts as not closed, so this returns false.
			if (reader != null && reader.IsClosed)
				return true;
			else
				return false;
		}

		protected void closeConnection()
		{
			// Closes only the reader; conn is left in its current state.
			if (reader != null && !reader.IsClosed)
				reader.Close();
		}
	}
}
