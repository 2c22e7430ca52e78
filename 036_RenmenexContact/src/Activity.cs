/*
 * Holds one CR_ACTIVITY row together with the looked-up names that Activities fills in, and reads,
 * saves or retires that row. Load reads the row for ActivityID, and Save hands the fields to the
 * CR_SaveActivity procedure and stores its result in ActivityID. Delete sets the row's status to
 * 0, which keeps it out of the status=1 filter in Activities.Load. ContactName and Owner each load
 * a Contact every time they are read.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using Renmenex.Utility;

namespace Renmenex.Contact
{
	public class Activity
	{ 
		public bool Updated = false;
		public bool Inserted = false;

		public Activity()
		{
			Prio = 0;
			// A new activity starts with status 1, the value Activities.Load filters on;
			// ActivityDate is not set and stays DateTime.MinValue.
			Status = 1;
			ActivityStatusID = 0;
			Notice = "";
			ParentActivityID = 0;
			ResponsibleID = 0;
			ProjectTypeID = 0;
			BusinessUnitID = 0;
			ActivityTypeID = 0;
			ContactID = 0;
			CompanyID = 0;
			ActivityID = 0;
			Connection = DB.Connection;
		}

		public string Connection {get; set;}
		public int ActivityID {get; set;}
		public int CompanyID {get; set;}
		public int ContactID {get; set;}
		public int ActivityTypeID {get; set;}
		public int BusinessUnitID {get; set;}
		public int ProjectTypeID{get; set;}
		public int ResponsibleID {get; set;}
		public int ParentActivityID {get; set;}
		public DateTime ActivityDate {get; set;}
		public string Notice {get; set;}
		public int ActivityStatusID {get; set;}
		public int Status {get; set;}
		public int Prio {get; set;}
		public DateTime Created {get; set;}
		public DateTime Modified {get; set;}
		public int OwnerID {get; set;}
        public string ActivityDateString
        {
            // Formatted with the current culture's short date pattern.
            get { return ActivityDate.ToShortDateString(); }
        }

		public Contact Owner 
		{
			// A new Contact is built from OwnerID on each read, so repeated access repeats the
			// lookup.
			get { return new Contact(OwnerID.ToString());}
		}
		public string ContactName
		{
			get { return LoadContactName(); }
		}
		public string BusinessUnit {get; set;}
		public string ActivityType {get; set;}
		public string ActivityStatus {get; set;}
		public string UserName {get; set;}
		public string ProjectType {get; set;}
		
		//This methods reads an Activity from the database
		public void Load()
		{
			// ActivityID 0 also passes this check. When no row matches, Read returns false and
			// every property keeps its value.
			if(ActivityID > -1)
			{				
				// Created, Modified and the name properties such as BusinessUnit are not selected,
				// so Load leaves them as they were.
				String sql = "select activity_id, fk_company_id, fk_contact_id, fk_activitytype_id, "+ 
					"fk_businessunit_id, fk_projecttype_id, fk_responsible_id, fk_parentactivity_id, "+
					"activitydate, notice, fk_owner_id, fk_activitystatus_id, "+
					" status, priority from CR_ACTIVITY where activity_id="+ActivityID;
				SqlDataReader r = DB.ExecuteReader(sql);
				if(r.Read())
				{					
					this.ActivityID = DBTools.ToInt32(r["activity_id"]);
					this.CompanyID = DBTools.ToInt32(r["fk_company_id"]);
					this.ContactID = DBTools.ToInt32(r["fk_contact_id"]);
					this.ActivityTypeID = DBTools.ToInt32(r["fk_activitytype_id"]);
					this.BusinessUnitID = DBTools.ToInt32(r["fk_businessunit_id"]);
					this.ProjectTypeID = DBTools.ToInt32(r["fk_projecttype_id"]);
					this.ResponsibleID = DBTools.ToInt32(r["fk_responsible_id"]);
					this.ParentActivityID = DBTools.ToInt32(r["fk_parentactivity_id"]);
					this.ActivityDate = DBTools.ToDateTime(r["activitydate"]);
					this.Notice = DBTools.ToString(r["notice"]);
					this.OwnerID = DBTools.ToInt32(r["fk_owner_id"]);
					this.ActivityStatusID = DBTools.ToInt32(r["fk_activitystatus_id"]);
					this.Status = DBTools.ToInt32(r["status"]);
					this.Prio = DBTools.ToInt32(r["priority"]);

				}
				r.Close();
			}
		}

		//This method saves the Activity
		public void Save()
		{
			// Eleven parameters are sent; Status and Prio are not among them, so Save does not
			// pass them to the procedure.
			SqlParameter[] SqlParams = new System.Data.SqlClient.SqlParameter[11];

			SqlParams[0] = new SqlParameter("@activity_id", SqlDbType.NVarChar,50);
			SqlParams[0].Value = this.ActivityID;
			
			SqlParams[1] = new SqlParameter("@fk_company_id", SqlDbType.Int);
			SqlParams[1].Value = this.CompanyID;

			SqlParams[2] = new SqlParameter("@fk_contact_id", SqlDbType.Int);
			SqlParams[2].Value = this.ContactID;

			SqlParams[3] = new SqlParameter("@fk_activitytype_id", SqlDbType.Int);
			SqlParams[3].Value = this.ActivityTypeID;

			SqlParams[4] = new SqlParameter("@fk_activitystatus_id", SqlDbType.Int);
			SqlParams[4].Value = this.ActivityStatusID;

			SqlParams[5] = new SqlParameter("@fk_projecttype_id", SqlDbType.Int);
			SqlParams[5].Value = this.ProjectTypeID;

			SqlParams[6] = new SqlParameter("@fk_responsible_id", SqlDbType.Int);
			SqlParams[6].Value = this.ResponsibleID;

			SqlParams[7] = new SqlParameter("@fk_parentactivity_id", SqlDbType.Int);
			SqlParams[7].Value = this.ParentActivityID;

			SqlParams[8] = new SqlParameter("@activitydate", SqlDbType.DateTime);
			SqlParams[8].Value = this.ActivityDate;

			SqlParams[9] = new SqlParameter("@notice", SqlDbType.Text);
			SqlParams[9].Value = this.Notice;

			SqlParams[10] = new SqlParameter("@fk_owner_id", SqlDbType.Int);
			SqlParams[10].Value = this.OwnerID;
						

			//Save to DB, get the new IdentityValue to localize the row
			ActivityID = DB.ExecuteNonQuerySP("CR_SaveActivity", SqlParams);
		}
		public void Delete()
		{
			// The row is kept and only marked with status 0; Activities.Load then skips it.
			DB.Execute("UPDATE CR_ACTIVITY SET status = 0 WHERE activity_id = " + ActivityID);

		}
		private string LoadContactName()
		{
			// A ContactID of 0 or less gives an empty name without a lookup. Otherwise the first
			// name and surname are joined by one space, so FirstName "A" and SurName "B" give "A
			// B".
			if(this.ContactID > 0 ) 
			{
				Contact c = new Contact(ContactID.ToString());
				return c.FirstName + " " + c.SurName;
			}
			else
			{
				return "";
			}
		}		
	}
}
