/*
 * Single department record whose base class receives the NL_Departement table and the
 * departement_id key; its name comes from the departement column.
 */
namespace Renmenex.Contact
{
	public class Department : LoadableObject
	{
		public Department()
   : base()
		{
			TableName = "NL_Departement";
			IdColumn = "departement_id";
		}

		public string DepartmentName { get; set; }

		protected override void ReadReader(System.Data.SqlClient.SqlDataReader reader)
		{
			DepartmentName = Renmenex.Contact.DBTools.ToString(reader["departement"]);
		}
	}
}
