/*
 * Holds the totals for one lesson: LessonResults calls the NL_GUI_Course procedure with LessonID
 * and copies the Total, Activ and Aborted columns of its first row as strings.
 */
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Contact
{
	public class Lesson
	{
		#region Constructor
		public Lesson() 
		{
			DefaultSettings();
		}
		#endregion

		#region Fuktion()

		private void DefaultSettings()
		{
			// The counts start as "0" so they read as zero when LessonResults finds no row or is
			// never called.
			LessonID = 0;
			LessonTotal = "0";
			LessonActiv = "0";
			LessonAborted = "0";

		}

		#endregion

		#region Properties

		public int LessonID { get; set; }
		public string LessonTotal { get; set; }
		public string LessonActiv { get; set; }
		public string LessonAborted { get; set; }

		#endregion

		#region Public Functions

		public void LessonResults()
		{
			SqlParameter[] paramArr = new SqlParameter[1];
			paramArr[0] = new SqlParameter("@ObjID", SqlDbType.Int);
			paramArr[0].Value = LessonID;
			SqlDataReader reader = DB.GetReader("NL_GUI_Course", paramArr);
			if (reader.Read())
			{
				LessonTotal = reader["Total"].ToString();
				LessonActiv = reader["Activ"].ToString();
				LessonAborted = reader["Aborted"].ToString();
			}
			reader.Close();
		}
		#endregion
	}
}
