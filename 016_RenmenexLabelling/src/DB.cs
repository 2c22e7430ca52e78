/*
 * Supplies one connection string read from application settings, plus static wrappers over
 * SqlHelper for text commands, stored procedures and datasets, and a conversion of database nulls
 * to empty strings.
 */
using System;
using System.Data;
using System.Configuration;
using System.Web;
using Microsoft.ApplicationBlocks.Data;
using System.Data.SqlClient;
namespace Renmenex.Labelling
{
	/// <summary>
	/// Holds shared data for communication with the database.
	/// </summary>
	public class DB
	{
		private static string mDsn;
		public static string DSN
		{
			get
			{
				// The setting is read again on every access. Appending an empty string turns a
				// missing setting (null) into an empty string.
				mDsn = ConfigurationSettings.AppSettings["LabellingDSN"] +"";
				return mDsn;
			}
		}
		public DB()
		{
		}
		public static int Execute(string sqlString)
		{
			return SqlHelper.ExecuteNonQuery(DSN,CommandType.Text , sqlString);
		}
		public static DataSet GetDataset(string sqlString)
		{
			return SqlHelper.ExecuteDataset(DSN,CommandType.Text , sqlString);
		}

		public static int Execute(string spName, System.Data.SqlClient.SqlParameter[] parameterValues)
		{
			return SqlHelper.ExecuteNonQuery(DSN,CommandType.StoredProcedure , spName, parameterValues);
		}

		public static string ToString(object source)
		{
			// Both a null reference and a database NULL come back as an empty string.
			if(source==null || source is System.DBNull)
			{
				return "";
			}
			else
			{
				return source.ToString();
			}
		}
	}
}
