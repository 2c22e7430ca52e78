/*
 * One entry from NL_Employees. Load reads its employees text for ID with a parameterized query,
 * and leaves Employees unchanged when ID is 0 or no row matches.
 */
namespace Renmenex.Contact
{
	public class EmployeeNumber
	{
		public int ID
		{
			get; set;
		}
		public string Employees
		{
			get; set;
		}

		public void Load()
		{
			if (ID != 0)
			{
				System.Data.SqlClient.SqlParameter[] sqlparams = new System.Data.SqlClient.SqlParameter[] 
					   {new System.Data.SqlClient.SqlParameter("Id", ID)};
				
				string cmdText = "SELECT * FROM NL_Employees WHERE employees_id= @Id";
				System.Data.SqlClient.SqlDataReader reader = DB.ExecuteReader(cmdText , sqlparams);

				if (reader.Read())
				{
					Employees = DBTools.ToString(reader["employees"]);
				}
				reader.Close();
			}
		}
	}
}
