/*
 * List of mail formats ordered by name, holding only those with status 1 unless ShowAll is set.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
	public class MailFormats : List<MailFormat>
	{
		#region properties
		public bool ShowAll { get; set; }
		#endregion
		#region constructors

		/// <summary>
		/// The parameterless constructor does not load; set ShowAll and then call Load.
		/// </summary>
		public MailFormats()
		{
			ShowAll = false;
		}

		public MailFormats(bool showAll)
		{
			ShowAll = showAll;
			Load();
		}

		#endregion

		#region public Funktion xy

		/// <summary>
		/// Load appends to the list without clearing it, so each further call adds the rows again.
		/// </summary>
		public void Load()
		{
			string sqlExpression = "SELECT * FROM NL_MailFormat ";
			if (ShowAll == false)
			{
				sqlExpression += " WHERE status = 1 ";
			}
			sqlExpression += " ORDER BY mailformat ";
			SqlDataReader reader = DB.ExecuteReader(sqlExpression);
			while (reader.Read())
			{
				MailFormat item = new MailFormat();
				item.ID = DBTools.ToInt32(reader["mailformat_id"]);
				item.Visible = DBTools.ToBoolean(reader["visible"]);
				item.MailFormatName = DBTools.ToString(reader["mailformat"]);
				item.Status = DBTools.ToInt32(reader["status"]);
				Add(item);
			}
			reader.Close();
		}

		#endregion
	}
}
