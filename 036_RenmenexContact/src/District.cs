/*
 * Single district record. The constructor gives its base class the NL_District table and the
 * district_id key, and ReadReader fills DistrictName from the district column, reading DBNull as
 * "".
 */
namespace Renmenex.Contact
{
	public class District : LoadableObject
	{
		#region Objeto Properties

		public string DistrictName
		{
			get;
			set;
		}

		#endregion Objeto Properties

		#region LoadableObject Member

		public District()
   : base()
		{
			TableName = "NL_District";
			IdColumn = "district_id";
		}

		protected override void ReadReader(System.Data.SqlClient.SqlDataReader reader)
		{
			DistrictName = Renmenex.Contact.DBTools.ToString(reader["district"]);
		}

		#endregion LoadableObject Member
	}
}
