/*
 * Loads the NL_COURSE_HOUR rows for one language, ordered by hour_id, through LoadableList;
 * ReadReaderToObject turns each reader row into an HourlyInterval.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class HourlyIntervals : LoadableList<HourlyInterval>
	{
		public HourlyIntervals(int language)
			: base(language, false, "NL_COURSE_HOUR", "ORDER BY hour_id") { }

		/// <summary>
		/// Column names here must match NL_COURSE_HOUR; DBTools converts each raw value to the
		/// property's type.
		/// </summary>
		protected override HourlyInterval ReadReaderToObject(SqlDataReader reader)
		{
			HourlyInterval hourlyInterval = new HourlyInterval();
			hourlyInterval.ID = DBTools.ToInt32(reader["hour_id"]);
			hourlyInterval.Description = DBTools.ToString(reader["description"]);
			hourlyInterval.Language = DBTools.ToInt32(reader["fk_language_id"]);
			hourlyInterval.Status = DBTools.ToBoolean(reader["status"]);
			return hourlyInterval;
		}
	}
}
