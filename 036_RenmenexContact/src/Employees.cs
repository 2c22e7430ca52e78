/*
 * Contacts linked as children of a parent contact through NL_RELATION. The int constructor loads
 * every such contact whose status is not 99, sorted by surname and first name. The public Load
 * instead narrows by contact type, a filter and a sort order.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class Employees : List<Contact>
	{
		public Employees()
		{ }

		public Employees(int employerId)
		{
			EmployerID = employerId;
			Load();
		}

		public int EmployerID { get; set; }

		/// <summary>
		/// filter is added after AND and sort after ORDER BY as SQL text, and an empty string skips
		/// either one. Here status must be below 99, whereas the private Load excludes only status
		/// 99 itself.
		/// </summary>
		public void Load(int contact_id, int contacttype_id, string sort, string filter)
		{
			string cmdText = "SELECT child_contact_id FROM NL_RELATION inner join NL_Contact " +
				"on child_contact_id=contact_id WHERE fk_contactstatus_id < 99 and fk_contacttype_id= " + contacttype_id + "  and (parent_contact_id = " + contact_id + ")";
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
				// Each Contact is built from the child contact id passed as text.
				Contact contact = new Contact(DBTools.ToString(reader["child_contact_id"]));
				this.Add(contact);
			}
			reader.Close();
		}

		private void Load()
		{
			SqlDataReader reader = DB.ExecuteReader(@"SELECT child_contact_id FROM NL_RELATION inner join NL_Contact on child_contact_id=contact_id WHERE fk_contactstatus_id <> 99 and (parent_contact_id = @EmployerId )
						 ORDER BY surname, firstname", new SqlParameter[] { new SqlParameter("EmployerId", EmployerID) });
			while (reader.Read())
			{
				Contact contact = new Contact(DBTools.ToString(reader["child_contact_id"]));
				this.Add(contact);
			}
			reader.Close();
		}
	}
}
