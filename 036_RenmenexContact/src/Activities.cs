/*
 * Loads the active activities of one contact or company, in one language, into a list of Activity
 * objects. Every constructor that takes a contact ID sets ContactID, LanguageID and MaxRows and
 * then calls Load at once. The parameterless one loads nothing, so the caller must set those
 * properties before calling Load. Load looks up the Contact to choose which foreign key to filter
 * on, builds one joined query, and maps each row onto a new Activity.
 */
using System;
using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
	public class Activities:System.Collections.Generic.List<Renmenex.Contact.Activity>
	{
		
		public Activities()
		{
			// No contact is set here and Load is not called, so the list starts empty.
			MaxRows = 0;	
		}

		public Activities(int contactID, int languageID)
		{
			ContactID = contactID;
			LanguageID = languageID;
			mIsOffer = false;
            MaxRows = 0;	
			Load();
		}

		public Activities(int contactID, int languageID, int maxRows)
		{
			ContactID = contactID;
			LanguageID = languageID;
			mIsOffer = false;
			MaxRows = maxRows;	
			Load();
		}

		public Activities(int contactID, int languageID, bool isOffer)
		{
			ContactID = contactID;
			LanguageID = languageID;
			mIsOffer = isOffer;
			MaxRows = 0;
			Load();
		}

		public Activities(int contactID, int languageID, bool isOffer, int maxRows)
		{
			ContactID = contactID;
			LanguageID = languageID;
			mIsOffer = isOffer;
			MaxRows = maxRows;
			Load();
		}
		
		private bool mIsOffer;

		/// <summary>
		/// Zero or less means no row limit; a positive value becomes a Top clause.
		/// </summary>
		public int MaxRows {get; set;}
		public int ContactID {get; set;}	
		public int LanguageID {get; set;}

		public void Load()
		{
		
			Contact contact = new Contact(ContactID.ToString());
		    // With MaxRows 5 the text starts "SELECT Top 5 CR_ACTIVITY.activity_id"; with 0 it
		    // starts "SELECT  CR_ACTIVITY.activity_id". The inner joins drop any activity whose
		    // business unit, type, status, project type or responsible contact row is missing. The
		    // status=1 test keeps out rows that Activity.Delete has set to 0.
		    string sql = "SELECT " + (MaxRows>0 ? "Top " + MaxRows : "") + 
			" CR_ACTIVITY.activity_id, CR_ACTIVITY.fk_company_id, CR_ACTIVITY.fk_contact_id, CR_ACTIVITY.fk_parentactivity_id, CR_ACTIVITY.fk_businessunit_id, CR_ACTIVITY.fk_responsible_id, CR_ACTIVITY.activitydate, CR_ACTIVITY.fk_activitystatus_id, CR_ACTIVITY.notice,  "+
			" CR_ACTIVITY.status, CR_ACTIVITY.priority, CR_ACTIVITY.created, CR_ACTIVITY.modified, CR_ACTIVITY.fk_owner_id, CR_ACTIVITY.fk_activitytype_id, CR_ACTIVITY.fk_projecttype_id, "+
			" CR_BUSINESSUNIT.unitname, CR_ACTIVITYTYPE.activitytype, CR_ACTIVITYSTATUS.statusname, CR_PROJECTTYPE.projecttype, NL_CONTACT.username "+
			" FROM CR_ACTIVITY inner join CR_BUSINESSUNIT on CR_ACTIVITY.fk_businessunit_id = CR_BUSINESSUNIT.businessunit_id inner join "+
			" CR_ACTIVITYTYPE on CR_ACTIVITY.fk_activitytype_id=CR_ACTIVITYTYPE.activitytype_id inner join CR_ACTIVITYSTATUS on CR_ACTIVITY.fk_activitystatus_id=CR_ACTIVITYSTATUS.activitystatus_id "+
			" inner join CR_PROJECTTYPE on CR_ACTIVITY.fk_projecttype_id=CR_PROJECTTYPE.projecttype_id inner join NL_CONTACT on CR_ACTIVITY.fk_responsible_id=NL_CONTACT.contact_id "+
			" WHERE CR_ACTIVITY.status=1 AND ";

			// For a contact of type "2" the ID is matched against the company column, otherwise
			// against the contact column; both branches bind the same @ContactId value.
			if(contact.ContactTypeID == "2")
			{
				sql += " CR_ACTIVITY.fk_company_id= @ContactId ";
			}
			else
			{
				sql += " CR_ACTIVITY.fk_contact_id= @ContactId ";
			}

			
			// The three language filters pick the name rows of one language. The order puts the
			// newest date first and breaks ties by the higher ID, so with a Top clause the latest
			// activities are kept.
			sql += " AND CR_BUSINESSUNIT.fk_language_id=@LanguageId AND CR_ACTIVITYSTATUS.fk_language_id=@LanguageId AND CR_ACTIVITYTYPE.fk_language_id=@LanguageId "+
			" ORDER BY CR_ACTIVITY.activitydate desc, CR_ACTIVITY.activity_id desc ";
						
			SqlDataReader r = DB.ExecuteReader(sql,
				new SqlParameter("LanguageId",LanguageID),
				new SqlParameter("ContactId",ContactID));
			
			// Load does not clear the list, so calling it again appends every row a second time.
			while (r.Read())
			{
				Activity a = new Activity();

				a.ActivityID = DBTools.ToInt32(r["activity_id"]);
				a.CompanyID = DBTools.ToInt32(r["fk_company_id"]);
				a.ContactID = DBTools.ToInt32(r["fk_contact_id"]);
				a.BusinessUnitID = DBTools.ToInt32(r["fk_businessunit_id"]);
				a.ActivityTypeID = DBTools.ToInt32(r["fk_activitytype_id"]);
				a.ResponsibleID = DBTools.ToInt32(r["fk_responsible_id"]);
				a.ParentActivityID = DBTools.ToInt32(r["fk_parentactivity_id"]);
				a.ActivityDate = DBTools.ToDateTime(r["activitydate"]);
				a.Notice = DBTools.ToString(r["notice"]);
				a.ActivityStatusID = DBTools.ToInt32(r["fk_activitystatus_id"]);
				a.ProjectTypeID = DBTools.ToInt32(r["fk_projecttype_id"]);
				a.BusinessUnit =  DBTools.ToString(r["unitname"]);
				a.ActivityType = DBTools.ToString(r["activitytype"]);
				a.ActivityStatus = DBTools.ToString(r["statusname"]);
				a.UserName = DBTools.ToString(r["username"]);
				a.ProjectType = DBTools.ToString(r["projecttype"]);
                a.Created = DBTools.ToDateTime(r["created"]);
                a.Modified = DBTools.ToDateTime(r["modified"]);
                a.OwnerID = DBTools.ToInt32(r["fk_owner_id"]);
                 
				// Mapped fields
                a.Prio = DBTools.ToInt32(r["priority"]);
				// Priority is converted like the other integer columns, so a null value does not
				// end the load partway.
				this.Add(a); 
			}
			r.Close();
		}                    
	}
}
