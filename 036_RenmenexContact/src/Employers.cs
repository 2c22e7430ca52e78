/*
 * Mirror of Employees in the other direction: contacts linked as parents of a child contact
 * through NL_RELATION. The int constructor loads every such contact whose status is not 99, sorted
 * by company. The public Load instead narrows by contact type, a filter and a sort order.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using Renmenex.Shop;


namespace Renmenex.Contact
{
	public class Employers : List<Contact>
	{
		public Employers()
		{ }

		public Employers(int employeeID)
		{
			EmployeeID = employeeID;
			Load();
		}

		public int EmployeeID { get; set; }

		/// <summary>
		/// filter is added after AND and sort after ORDER BY, and an empty string skips either one.
		/// Status must be below 99 here, while the private Load excludes only status 99.
		/// </summary>
		public void Load(int contact_id, int contacttype_id, string sort, string filter)
		{
			string cmdText = "SELECT parent_contact_id FROM NL_RELATION inner join NL_Contact " +
				"on parent_contact_id=contact_id WHERE fk_contactstatus_id < 99 and fk_contacttype_id= " + contacttype_id + "  and (child_contact_id = " + contact_id + ")";
			if (filter != "")
			{
				cmdText += " and " + filter;
			}
			if (sort != "")
			{
				cmdText += " ORDER By " + sort;
			}
			SqlDataReader reader = DB.ExecuteReader(cmdText);
			while (reader.Read())
			{
				Contact contact = new Contact(DBTools.ToString(reader["parent_contact_id"]));
				this.Add(contact);
			}
			reader.Close();
		}

		private void Load()
		{
			// The status column is qualified with NL_Contact, and EmployeeID is placed into the
			// text directly rather than passed as a parameter.
			string cmdText = "SELECT parent_contact_id FROM NL_RELATION inner join NL_Contact on parent_contact_id=contact_id " +
				"WHERE NL_Contact.fk_contactstatus_id <> 99 and (child_contact_id = " + EmployeeID + ")";
			cmdText += " ORDER BY company";
			
			SqlDataReader reader = DB.ExecuteReader(cmdText);
			while (reader.Read())
			{
				Contact contact = new Contact(DBTools.ToString(reader["parent_contact_id"]));
				this.Add(contact);
			}
			reader.Close();
		}
		
	}
}
