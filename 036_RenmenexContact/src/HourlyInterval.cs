/*
 * Plain data holder for one hourly interval row: id, description, language id and status flag.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class HourlyInterval
	{
		public int ID { get; set; }
		public string Description { get; set; }
		public int Language { get; set; }
		public bool Status { get; set; }
	}
}
