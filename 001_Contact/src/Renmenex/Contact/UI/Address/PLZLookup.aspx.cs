/*
 * Answers a postal-code or city autocomplete query for the address form and writes the matches
 * into the `city` literal as one bracketed, comma-separated text. Page_Load reads the query string
 * and builds a parameterised WHERE clause, which LoadCities appends to a fixed SELECT. If nothing
 * matches, the literal gets the marker NOENTRIES instead.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Web;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

namespace Renmenex.Contact.UI.Address
{
	public class PLZLookup : System.Web.UI.Page
	{

		protected Renmenex.Contact.Contact Contact;
		protected System.Data.SqlClient.SqlConnection sqlConnection1;
		protected System.Data.SqlClient.SqlCommand sqlCommand1;
		protected System.Data.SqlClient.SqlDataReader sqlDRPLZ;
		protected System.Web.UI.WebControls.Literal city;

		protected void Page_Load(object sender, System.EventArgs e)
		{
			string strWhere = "";
			List<SqlParameter> parameters = new List<SqlParameter>();
			// A missing parameter is treated as an empty string, so empty and absent both mean "do
			// not filter on this field".
			string strCity = Request.QueryString["city"]  == null ? "" : Request.QueryString["city"] ;
			string strPLZ  = Request.QueryString["plz"]  == null ? "" : Request.QueryString["plz"] ;
			string strCountryId = Request.QueryString["CountryId"];
			this.Contact = new Renmenex.Contact.Contact();

			if (strCity != "")
			{
				// The city filter is a prefix match. For example, city=Z[ue]rich becomes the
				// parameter value "Zürich%".
				strWhere =  " WHERE city LIKE @city";
				parameters.Clear();
				parameters.Add(new SqlParameter("@city", LetterReplace(strCity) + "%"));
			}
			if (strPLZ != "")
			{
				// When both city and plz are given, this assignment and the Clear below replace
				// the city filter, so only the postal-code prefix is used.
				strWhere =  " where postal_code LIKE @plz";
				parameters.Clear();
				parameters.Add(new SqlParameter("@plz", strPLZ + "%"));
			}

			// A CountryId of null, empty or "0" adds no country condition. Any other value narrows
			// the result to that country.
			if (strCountryId != null && !strCountryId.Equals("") && !strCountryId.Equals("0"))
			{
				//bezieht sich auf Adresse, die gerade bearbeitet wird
				if (strWhere.ToLower().Contains(" where "))
				{
					// The check is made on the lowercased text because the two branches above
					// write WHERE in different cases. The country parameter is added to whatever
					// parameter is already in the list.
					strWhere = strWhere + " AND fk_Country_Id = @countryId";
				}
				else
					strWhere = " WHERE fk_Country_Id = @countryId";
				parameters.Add(new SqlParameter("@countryId", strCountryId));
				
			}
			

			LoadCities(strWhere, parameters);

		}
		
		/// <summary>
		/// Turns bracketed letter codes from the query string into accented letters, for example
		/// "[ae]" into "ä" and "[c]" into "ç". Text without brackets comes back unchanged.
		/// </summary>
		private string LetterReplace(string city)
		{
			city = city.Replace("[ae]", "ä");
			city = city.Replace("[oe]", "ö");
			city = city.Replace("[ue]", "ü");

			city = city.Replace("[a]", "à");
			city = city.Replace("[ea]", "é");
			city = city.Replace("[ee]", "è");
			city = city.Replace("[c]", "ç");
			return city;
		}

		private void LoadCities(string sqlWhere, List<SqlParameter> parameters)
		{
			sqlConnection1 = new SqlConnection();
			sqlCommand1 = new System.Data.SqlClient.SqlCommand();

			sqlConnection1.ConnectionString = Contact.Connection;
			sqlConnection1.Open();
			try
			{

			sqlCommand1.Connection = sqlConnection1;			
			// The WHERE text comes only from the fixed fragments built in Page_Load. All values
			// reach the database as parameters.
			sqlCommand1.CommandText = "SELECT postal_code + ' - ' + city AS pc_city FROM NL_POSTALCODE "+ sqlWhere;
			sqlCommand1.Parameters.AddRange(parameters.ToArray());

			sqlDRPLZ = sqlCommand1.ExecuteReader();

			if (sqlDRPLZ.HasRows)
			{
				while (sqlDRPLZ.Read()) 
				{
					// Each row is appended with a leading comma, with trailing spaces trimmed from
					// the padded column value.
					city.Text = city.Text + "," + sqlDRPLZ.GetString(0).TrimEnd(' ');
				}
				// Substring(1) drops the first comma, which assumes the literal started empty. Two
				// rows "8000 - Zürich" and "8001 - Zürich" give "[8000 - Zürich,8001 - Zürich]".
				city.Text = "[" + city.Text.Substring(1) + "]";
			}
			else
			{
				city.Text = "NOENTRIES";
			}
			}
			finally
			{
				// The reader is closed only if ExecuteReader got as far as assigning it. The
				// connection is closed in every case.
				if (sqlDRPLZ != null)
					sqlDRPLZ.Close();
				sqlConnection1.Close();
			}
		}

		#region Vom Web Form Designer generierter Code
		override protected void OnInit(EventArgs e)
		{
			//
			// CODEGEN: Dieser Aufruf ist für den ASP.NET Web Form-Designer erforderlich.
			//
			InitializeComponent();
			base.OnInit(e);
		}
		
		/// <summary>
		/// Erforderliche Methode für die Designerunterstützung. Der Inhalt der Methode darf
		/// nicht mit dem Code-Editor geändert werden.
		/// </summary>
		private void InitializeComponent()
		{
			
		}
		#endregion
	}
}
