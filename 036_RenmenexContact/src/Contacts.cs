/*
 * Collects Contact objects found by one of four queries against NL_CONTACT; the caller sets the
 * filter properties first and then picks the query. Every query reads only contact_id and builds
 * each Contact from that ID as a string. Empty strings and zero IDs are the defaults and mean a
 * filter is not applied. None of the query methods clears the list, so running two of them in turn
 * gives the union, with possible repeats.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using Renmenex.Shop;
using Renmenex.Utility;

namespace Renmenex.Contact
{
	/// <summary>
	/// Summary description for Contacts.
	/// </summary>
	public class Contacts : List<Renmenex.Contact.Contact>
	{
		/// <summary>
		/// Used by SearchForNewRelation, where a non-zero value looks up just this contact.
		/// </summary>
		private int mContactID = 0;
		private string mName = "";
		private string mFirstName = "";
		private string mEmail = "";
		private bool mPartner = false;
		/// <summary>
		/// The parent whose existing children SearchForNewRelation leaves out; the value goes into
		/// the subquery as is, zero included.
		/// </summary>
		private int mParentContactID = 0;

		private string mSerial = "";
		private string mLicence = "";
		private string mComment = "";
		private string mContactType = "";

		public string Serial
		{
			get { return mSerial; }
			set { mSerial = value; }
		}

		public string Licence
		{
			get { return mLicence; }
			set { mLicence = value; }
		}

		public string Comment
		{
			get { return mComment; }
			set { mComment = value; }
		}

		public string ContactType
		{
			get { return mContactType; }
			set { mContactType = value; }
		}

		public int ContactID
		{
			get {return mContactID;}
			set {mContactID = value;}
		}
		
		public string Name
		{
			get {return mName;}
			set {mName = value;}
		}
		
		public string FirstName
		{
			get {return mFirstName;}
			set {mFirstName = value;}
		}
		
		public string Email
		{
			get {return mEmail;}
			set {mEmail = value;}
		}

		public bool Partner
		{
			get {return mPartner;}
			set {mPartner = value;}
		}

		public int ParentContactID
		{
			get {return mParentContactID;}
			set {mParentContactID = value;}
		}
		public Contacts()
		{
		}

		/// <summary>
		/// Partner chooses between only the contacts flagged partner = 1 and every contact; the
		/// name and email fields play no part here.
		/// </summary>
		public void Load()
		{
			if(mPartner)
			{
				System.Data.SqlClient.SqlDataReader reader;
				string sql = "";
				sql = "SELECT contact_id FROM NL_CONTACT WHERE partner = 1";
				reader = DB.ExecuteReader(sql);
				while(reader.Read())
				{
				    Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(DBTools.ToString(reader["contact_id"]));
					base.Add(c);
				}
				reader.Close();
			}
			else
			{
				System.Data.SqlClient.SqlDataReader reader;
				string sql = "";
				sql = "SELECT contact_id FROM NL_CONTACT";
				reader = DB.ExecuteReader(sql);
				while(reader.Read())
				{
                    Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(DBTools.ToString(reader["contact_id"]));
					base.Add(c);
				}
				reader.Close();
			}
		}

		public void Search()
		{
			System.Data.SqlClient.SqlDataReader reader;
			string sql = "";
			string subSql = "";
			List<SqlParameter> parameters = new List<SqlParameter>();
			sql = "SELECT contact_id FROM NL_CONTACT where ";
			if(mName != "")
			{
				subSql += "Surname=@Name AND ";
				parameters.Add(new SqlParameter("Name", mName ?? ""));
			}
			if(mFirstName != "")
			{
				subSql += "Firstname=@FirstName AND ";
				parameters.Add(new SqlParameter("FirstName", mFirstName ?? ""));
			}
			if(mEmail != "")
			{
				subSql += "Email=@Email";
				parameters.Add(new SqlParameter("Email", mEmail ?? ""));
			}
			if(subSql != "")
			{
				if(subSql.EndsWith("AND "))
				{
					subSql = subSql.Remove(subSql.LastIndexOf("AND "));
				}
				sql += subSql;
			}
			else
			{
				sql = sql.Replace("where","");
			}
			reader = DB.ExecuteReader(sql, parameters.ToArray());
			while(reader.Read())
			{
				Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(DBTools.ToString(reader["contact_id"]));
				base.Add(c);
			}
			reader.Close();

		}

		/// <summary>
		/// Finds contacts who ordered a product matching any of licence, serial or a comment
		/// substring, optionally limited to one contact type; DISTINCT keeps a contact with several
		/// matching order lines to one row.
		/// </summary>
		public void SearchForProduct()
		{
			System.Data.SqlClient.SqlDataReader reader;
			string sql = "";
			List<SqlParameter> parameters = new List<SqlParameter>();
			sql = "SELECT distinct NL_CONTACT.contact_id FROM NL_CONTACT inner join SHOP_ORDER on NL_CONTACT.contact_id=SHOP_ORDER.contact_id inner join SHOP_ORDER_PRODUCT on SHOP_ORDER.order_id=SHOP_ORDER_PRODUCT.order_id where (";
			if(Licence!="")
			{
				sql += " SHOP_ORDER_PRODUCT.licence=@Licence OR";
				parameters.Add(new SqlParameter("Licence", Licence ?? ""));
			}
			if(Serial!="")
			{
				sql += " SHOP_ORDER_PRODUCT.serial=@Serial OR";
				parameters.Add(new SqlParameter("Serial", Serial ?? ""));
			}
			if(Comment!="")
			{
				sql += " SHOP_ORDER_PRODUCT.comment like '%' + @Comment + '%' OR";
				parameters.Add(new SqlParameter("Comment", Comment ?? ""));
			}
			// Each filter ends with "OR", and only the last one is cut before the closing
			// parenthesis. Example: Licence and Serial set give "( ...licence=@Licence OR
			// ...serial=@Serial )".
			if(sql.EndsWith("OR"))
			{
				sql = sql.Remove(sql.LastIndexOf("OR"));
			}
			sql += ")";
			// The contact type is added with AND outside the parentheses, so it narrows all of the
			// OR matches together.
			if(ContactType!="")
			{
				sql += " AND NL_CONTACT.fk_contacttype_id=@ContactType";
				parameters.Add(new SqlParameter("ContactType", ContactType ?? ""));
			}

			reader = DB.ExecuteReader(sql, parameters.ToArray());
			while(reader.Read())
			{
				Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(DBTools.ToString(reader["contact_id"]));
				base.Add(c);
			}
			reader.Close();

		}

		/// <summary>
		/// Lists contacts that are not yet children of ParentContactID; rows with no relation at
		/// all pass the NOT EXISTS check. A contact with several relations can appear once
		/// per joined row.
		/// </summary>
		public void SearchForNewRelation()
		{
			System.Data.SqlClient.SqlDataReader reader;
			string sql = "";
			string subsql = "";
			List<SqlParameter> parameters = new List<SqlParameter>();
			sql = "SELECT contact_id FROM NL_CONTACT LEFT OUTER JOIN NL_RELATION ON NL_CONTACT.contact_id = NL_RELATION.child_contact_id";
			// A given ContactID overrides the name and email filters and checks just that one
			// contact against the parent.
			if(mContactID!=0)
			{
				subsql = " WHERE  (contact_id = " + mContactID + ") and (NOT EXISTS (SELECT 1 FROM NL_RELATION r WHERE r.child_contact_id = NL_CONTACT.contact_id AND r.parent_contact_id = " + mParentContactID + "))";
			}
			else
			{
				// Without an ID, the search needs contact_id above zero and fk_contactstatus_id
				// below 10, and matches surname, first name and email by prefix.
				subsql = " WHERE  (contact_id > 0 ) AND (NOT EXISTS (SELECT 1 FROM NL_RELATION r WHERE r.child_contact_id = NL_CONTACT.contact_id AND r.parent_contact_id = " + mParentContactID + ")) AND fk_contactstatus_id < 10 AND ";
				if(mName != "")
				{
					subsql += "Surname like @Name + '%' AND ";
					parameters.Add(new SqlParameter("Name", mName ?? ""));
				}
				if(mFirstName != "")
				{
					subsql += "Firstname like @FirstName + '%' AND ";
					parameters.Add(new SqlParameter("FirstName", mFirstName ?? ""));
				}
				if(mEmail != "")
				{
					subsql += "Email like @Email + '%'";
					parameters.Add(new SqlParameter("Email", mEmail ?? ""));
				}
			}
			// Cuts the dangling AND, including the one after the fixed part when no filter is set.
			// Example: FirstName "An" alone ends with "fk_contactstatus_id < 10 AND Firstname like
			// @FirstName + '%' ".
			if(subsql.EndsWith("AND "))
			{
				subsql = subsql.Substring(0, subsql.LastIndexOf("AND "));
			}
			sql += subsql + " ORDER BY surname, firstname";
			reader = DB.ExecuteReader(sql, parameters.ToArray());
			while(reader.Read())
			{
				Renmenex.Contact.Contact c = new Renmenex.Contact.Contact(DBTools.ToString(reader["contact_id"]));
				base.Add(c);
			}
			reader.Close();
		}		
	}
}
