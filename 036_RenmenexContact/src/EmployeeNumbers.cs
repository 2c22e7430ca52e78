/*
 * All rows of NL_EMPLOYEES as EmployeeNumber objects, read as soon as the list is built.
 */
using System.Collections.Generic;

namespace Renmenex.Contact
{
	public class EmployeeNumbers : List<EmployeeNumber>
	{
		public EmployeeNumbers()
		{
			// Because the constructor already loads, each further Load call adds every row again.
			Load();
		}
		public void Load()
		{
			string cmdText = "SELECT * FROM NL_EMPLOYEES";
			System.Data.SqlClient.SqlDataReader reader = DB.ExecuteReader(cmdText);

			while (reader.Read())
			{
				EmployeeNumber type = new EmployeeNumber();
				type.ID = DBTools.ToInt32(reader["employees_id"]);
				type.Employees = DBTools.ToString(reader["employees"]);
				
				this.Add(type);
			}
			reader.Close();
		}
	}
}
