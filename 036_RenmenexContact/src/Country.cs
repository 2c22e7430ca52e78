/*
 * Maps one NL_COUNTRY row, keyed by country_id, onto a loadable object holding names, codes and
 * ISO abbreviations.
 */
namespace Renmenex.Contact
{
	/// <summary>
	/// Description of Country.
	/// </summary>
	public class Country : LoadableObject
	{

        public Country()
        {
            TableName = "NL_COUNTRY";
            IdColumn = "country_id";
        }

        public string CountryName { get; set; }

	    public string CountryCode { get; set; }

        public string Continent { get; set; }

        public string ISOA2 { get; set; }

        public string ISOA3 { get; set; }

	    /// <summary>
	    /// Fills the same columns that Countries.Load sets on its items; neither reads Continent,
	    /// so it stays null unless assigned directly.
	    /// </summary>
	    protected override void ReadReader(System.Data.SqlClient.SqlDataReader reader)
	    {
            ID = DBTools.ToInt32(reader["country_id"]);
            CountryName = DBTools.ToString(reader["country"]);
            CountryCode = DBTools.ToString(reader["country_code"]);
            ISOA2 = DBTools.ToString(reader["ISOA2"]);
            ISOA3 = DBTools.ToString(reader["ISOA3"]);
            LanguageID = DBTools.ToInt32(reader["fk_language_id"]);
	    }
	}
}
