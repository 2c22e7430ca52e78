/*
 * Reads one row of the obj table by id and exposes its id, name and class id. Before Load runs,
 * the properties return 0 or an empty string. Load reads the first row without checking for one,
 * so an id with no match throws.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Contact
{
	/// <summary>
	/// Contains functions for the tbl "Obj"
	/// </summary>
	public class Obj
	{
		private DataSet dsObj;
		private DataRow rowObj;

		public Obj() { }

		public Obj(string id)
		{
			Load(id);
		}

		public int ID
		{
			get { return rowObj != null ? Convert.ToInt32(rowObj["obj_ID"]) : 0; }
		}
		public string Name
		{
			get { return rowObj != null ? rowObj["objname"].ToString() : ""; }
		}
		public int ClassID
		{
			get { return rowObj != null ? System.Convert.ToInt32(rowObj["obj_class_ID"]) : 0; }
		}

		/// <summary>
		/// The int overload converts the id to a string and reuses the string query.
		/// </summary>
		public void Load(int id)
		{
			Load(id.ToString());
		}
		
		public void Load(string id)
		{
			dsObj = DB.GetDataset("SELECT obj_id, objname, obj_class_id FROM obj WHERE obj_id = @ObjId ", new SqlParameter("ObjId", id));
			rowObj = dsObj.Tables[0].Rows[0];
		}
	}
}
