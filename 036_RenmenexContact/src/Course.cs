/*
 * Holds one course, one contact's enrolment in a course and one absence in a single object, each
 * loaded from and saved to its own table. The search methods fill the properties from a row picked
 * by the object's IDs, and the save methods pass those properties to a stored procedure. Status is
 * shared by all three, so the last loaded or set value is what any save sends. The check methods
 * only read, while ExistCourse may write a course row.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class Course
	{
        public Course()
		{
			this.DefaultSettings();
            this.Connection     = DB.Connection;
        }

        #region Private Methoden

        /// <summary>
        /// Status 3 here is the value matched by the status = 3 filters in searchCourseContact,
        /// checkCourse and checkCourseContact; AbsenceID, the dates and Created keep their type
        /// defaults.
        /// </summary>
        private void DefaultSettings()
		{
			this.CourseContactID	= 0;
			this.CourseID			= 0;
			this.ContactID			= 0;
			this.LastObjID			= 0;

			this.IntervalContact	= 0;
			this.HourContact		= 0;

			this.IntervalCourse		= 0;
			this.HourCourse			= 0;

			this.IntervalVisible	= false;
			this.HourVisible		= false;

			this.Status				= 3;

			CourseTotal				= "0";
			CourseActiv				= "0";
			CourseAborted			= "0";
		}

        /// <summary>
        /// Reads only the first row, and callers call it only when exactly one came back; every
        /// column must be present and non-null for Convert to succeed.
        /// </summary>
        private void fillCourse(ref DataSet dsResult)
        {
            DataRow row             = dsResult.Tables[0].Rows[0];

            this.CourseID		    = Convert.ToInt32(row["course_id"]);
            this.IntervalCourse		= Convert.ToInt32(row["fk_interval_id"]);
            this.IntervalVisible	= Convert.ToBoolean(row["interval_visible"]);
            this.HourCourse			= Convert.ToInt32(row["fk_hour_id"]);
            this.HourVisible		= Convert.ToBoolean(row["hour_visible"]);
            this.Status				= Convert.ToInt32(row["status"]);
            this.Created			= Convert.ToDateTime(row["created"]);
        }

		/// <summary>
		/// Overwrites CourseID and ContactID with the stored values, along with Status and Created,
		/// so course data loaded earlier is partly replaced.
		/// </summary>
		private void fillCourseContact(ref DataSet dsResult)
		{
			DataRow row				= dsResult.Tables[0].Rows[0];

			this.CourseContactID	= Convert.ToInt32(row["course_contact_id"]);
			this.CourseID			= Convert.ToInt32(row["fk_course_id"]);
			this.ContactID			= Convert.ToInt32(row["fk_contact_id"]);
			this.LastObjID			= Convert.ToInt32(row["last_fk_obj_id"]);
			this.LastSend			= Convert.ToDateTime(row["last_send"]);
			this.IntervalContact	= Convert.ToInt32(row["lesson_interval"]);
			this.HourContact		= Convert.ToInt32(row["lesson_hour"]);
			this.Status				= Convert.ToInt32(row["status"]);
			this.Created			= Convert.ToDateTime(row["created"]);
		}

		/// <summary>
		/// Sets the absence fields plus ContactID and Status; the course fields stay as they were.
		/// </summary>
		private void fillAbsence(ref DataSet dsResult)
		{
			DataRow row				= dsResult.Tables[0].Rows[0];

			this.AbsenceID			= Convert.ToInt32(row["absence_id"]);
			this.ContactID			= Convert.ToInt32(row["fk_contact_id"]);
			this.StartDate			= Convert.ToDateTime(row["startdate"]);
			this.EndDate			= Convert.ToDateTime(row["enddate"]);
			this.Status				= Convert.ToInt32(row["status"]);
		}

		#endregion

		#region Public Properties

		/// <summary>
		/// Ermöglicht den Zugriff auf die zugewiesene Datenbankverbindung.
		/// </summary>
		public string Connection { get; set; }

		public int CourseContactID { get; set; }
	
		public int CourseID { get; set; }

		public int AbsenceID { get; set; }
		
		public int ContactID { get; set; }

		public int LastObjID { get; set; }
		
		public DateTime LastSend { get; set; }
		
		public DateTime StartDate { get; set; }

		public DateTime EndDate { get; set; }

		/// <summary>
		/// The protected setter leaves assignment to this class and subclasses; here only the fill
		/// methods set it.
		/// </summary>
		public DateTime Created { get; protected set; }
		
		public int Status { get; set; }

		public int IntervalCourse { get; set; }

		public int HourCourse { get; set; }

		public int IntervalContact { get; set; }

		public int HourContact { get; set; }

		public bool IntervalVisible { get; set; }

		public bool HourVisible { get; set; }
		
		public string CourseTotal { get; set; }
	
		public string CourseActiv { get; set; }
		
		public string CourseAborted { get; set; }

		#endregion

        #region Public Methoden

        /// <summary>
        /// Sends the course fields to NL_SaveCourse; whether a row is inserted or updated is up to
        /// that procedure.
        /// </summary>
        public void saveCourse()
		{
			SqlParameter[] sqlParams	= new SqlParameter[6];

            sqlParams[0]				= new SqlParameter("@CourseID",		SqlDbType.Int);
            sqlParams[0].Value			= this.CourseID;

            sqlParams[1]				= new SqlParameter("@IntervalID",	SqlDbType.Int);
            sqlParams[1].Value			= this.IntervalCourse;

            sqlParams[2]				= new SqlParameter("@Interval",		SqlDbType.Bit);
            sqlParams[2].Value			= this.IntervalVisible;

            sqlParams[3]				= new SqlParameter("@HourID",		SqlDbType.Int);
            sqlParams[3].Value			= this.HourCourse;

            sqlParams[4]				= new SqlParameter("@Hour",			SqlDbType.Bit);
            sqlParams[4].Value			= this.HourVisible;

            sqlParams[5]				= new SqlParameter("@Status",		SqlDbType.Int);
            sqlParams[5].Value			= this.Status;

            DB.ExecuteNonQuerySP("NL_SaveCourse", sqlParams);
		}

		/// <summary>
		/// Sends all eight enrolment fields to NL_SaveCourseContact, including the shared Status.
		/// </summary>
		public void saveCourseContact()
		{
			SqlParameter[] sqlParams	= new SqlParameter[8];

			sqlParams[0]				= new SqlParameter("@CourseContactID",	SqlDbType.Int);
			sqlParams[0].Value			= this.CourseContactID;

			sqlParams[1]				= new SqlParameter("@CourseID",			SqlDbType.Int);
			sqlParams[1].Value			= this.CourseID;

			sqlParams[2]				= new SqlParameter("@ContactID",		SqlDbType.Int);
			sqlParams[2].Value			= this.ContactID;

            sqlParams[3]				= new SqlParameter("@LastObjID",		SqlDbType.Int);
			sqlParams[3].Value			= this.LastObjID;

			sqlParams[4]				= new SqlParameter("@LastSend",			SqlDbType.DateTime);
			sqlParams[4].Value			= this.LastSend;

			sqlParams[5]				= new SqlParameter("@Interval",			SqlDbType.Int);
			sqlParams[5].Value			= this.IntervalContact;

			sqlParams[6]				= new SqlParameter("@Hour",				SqlDbType.Int);
			sqlParams[6].Value			= this.HourContact;

            sqlParams[7]				= new SqlParameter("@Status",			SqlDbType.Int);
			sqlParams[7].Value			= this.Status;

			DB.ExecuteNonQuerySP("NL_SaveCourseContact", sqlParams);
		}

		/// <summary>
		/// Sends the absence fields to NL_SaveAbsence together with the shared ContactID and
		/// Status.
		/// </summary>
		public void saveAbsence()
		{
			SqlParameter[] sqlParams	= new SqlParameter[5];

			sqlParams[0]				= new SqlParameter("@AbsenceID",		SqlDbType.Int);
			sqlParams[0].Value			= this.AbsenceID;

			sqlParams[1]				= new SqlParameter("@ContactID",		SqlDbType.Int);
			sqlParams[1].Value			= this.ContactID;

			sqlParams[2]				= new SqlParameter("@StartDate",		SqlDbType.DateTime);
			sqlParams[2].Value			= this.StartDate;

			sqlParams[3]				= new SqlParameter("@EndDate",			SqlDbType.DateTime);
			sqlParams[3].Value			= this.EndDate;

            sqlParams[4]				= new SqlParameter("@Status",			SqlDbType.Int);
			sqlParams[4].Value			= this.Status;

			DB.ExecuteNonQuerySP("NL_SaveAbsence", sqlParams);
		}

        /// <summary>
        /// Loads the course by CourseID; if no row or more than one comes back, every property
        /// keeps its earlier value.
        /// </summary>
        public void searchCourse()
		{
			DataSet dsResult 			= new DataSet();
			DB.FillDataset("Select * From NL_COURSE Where course_id = " + this.CourseID.ToString(), ref dsResult);

            if (dsResult.Tables[0].Rows.Count == 1)
			{
                this.fillCourse(ref dsResult);
			}
		}

		public void searchCourseContact()
		{
			DataSet dsResult			= new DataSet();
			string sql					= "Select * From NL_COURSE_CONTACT ";
			// With no CourseContactID set, the lookup is by course and contact among rows with
			// status 3; otherwise it is by the ID alone. Example: CourseID 5 and ContactID 12 give
			// "status = 3 AND fk_course_id = 5 AND fk_contact_id = 12".
			if(this.CourseContactID == 0)
			{
				sql						+= @" Where status = 3 
				AND fk_course_id = " + this.CourseID.ToString() + " AND fk_contact_id = " + this.ContactID.ToString();
			}
			else
			{
				sql						+= " Where course_contact_id = " + this.CourseContactID.ToString();
			}
			DB.FillDataset(sql, ref dsResult);

			if (dsResult.Tables[0].Rows.Count == 1)
			{
				this.fillCourseContact(ref dsResult);
			}
		}

		public void searchAbsence()
		{
			DataSet dsResult			= new DataSet();
			string sql					= "Select * From NL_ABSENCE ";
			// With AbsenceID 0 the absences of ContactID are selected, and the object is filled
			// only when that contact has exactly one; two rows leave it unchanged.
			if(this.AbsenceID == 0)
			{
				sql						+= " Where fk_contact_id = " + this.ContactID.ToString();
			}
			else
			{
				sql						+= " Where absence_id = " + this.AbsenceID.ToString();
			}
			DB.FillDataset(sql, ref dsResult);

			if (dsResult.Tables[0].Rows.Count == 1)
			{
				this.fillAbsence(ref dsResult);
			}
		}


        /// <summary>
        /// Returns the course ID as text when a course with that ID has status 3, else "0".
        /// Example: course 7 with status 3 gives "7", with status 1 it gives "0". The parameter
        /// shadows the CourseID property.
        /// </summary>
        public string checkCourse(int CourseID)
		{
			string CourseIDResult		= "0";

			SqlParameter[] sqlParams	= new SqlParameter[1];
            sqlParams[0]				= new SqlParameter("@CourseID", CourseID);

            string sql					= "SELECT course_id as CourseID FROM NL_COURSE WHERE (course_id = @CourseID AND status = 3)";
            SqlDataReader reader		= DB.ExecuteReader(sql, sqlParams);

			if (reader.Read())
			{
				CourseIDResult			= reader["CourseID"].ToString();
			}
			reader.Close();

			return CourseIDResult;
        }

		/// <summary>
		/// When no course with the given ID exists, sets IntervalCourse and HourCourse to the
		/// lowest IDs in NL_COURSE_INTERVAL and NL_COURSE_HOUR, then saves the object's current
		/// course fields through saveCourse.
		/// </summary>
		public void ExistCourse(int CourseID)
		{
			SqlParameter[] sqlParams	= new SqlParameter[1];
            sqlParams[0]				= new SqlParameter("@CourseID", CourseID);

            string sql					= "SELECT course_id as CourseID FROM NL_COURSE WHERE (course_id = @CourseID)";
            SqlDataReader reader		= DB.ExecuteReader(sql, sqlParams);
			if (!reader.Read())
			{
				this.IntervalCourse		= Convert.ToInt32(DB.GetScalar("SELECT MIN(interval_id)AS interval_id FROM NL_COURSE_INTERVAL"));
				this.HourCourse			= Convert.ToInt32(DB.GetScalar("SELECT MIN(hour_id)AS hour_id FROM NL_COURSE_HOUR"));
				this.saveCourse();
			}
			reader.Close();
		}

		/// <summary>
		/// Returns "0" when nothing matches, as checkCourse does.
		/// </summary>
		public string checkCourseContact(int CourseID, int ContactID)
		{
			string CourseContactIDResult	= "0";

			SqlParameter[] sqlParams		= new SqlParameter[2];
            sqlParams[0]					= new SqlParameter("@CourseID", CourseID);
            sqlParams[1]					= new SqlParameter("@ContactID", ContactID);

            // Only an enrolment with status 3 counts; if several match, the ID of whichever row is
            // read first is returned.
            string sql						= "SELECT course_contact_id as CCID FROM NL_COURSE_CONTACT WHERE (fk_course_id = @CourseID AND fk_contact_id = @ContactID AND status = 3)";
            SqlDataReader reader			= DB.ExecuteReader(sql, sqlParams);

			if (reader.Read())
			{
				CourseContactIDResult		= reader["CCID"].ToString();
			}
			reader.Close();

			return CourseContactIDResult;
		}

		#endregion
	}
}
