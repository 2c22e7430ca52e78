/*
 * Describes regions from NL_Region in one language. A single Region fetches its name by id and
 * language. Regions lists them through LoadableList, sorted by region name.
 */
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    //Instanz
    public class Region
    {
        #region Properties

        public int ID { get; set; }
        public string RegionName { get; set; }
        public int Status { get; set; }
        public int LanguageID { get; set; }

        #endregion

        #region Methods

        public void Load()
        {
            // An ID of 0 skips the query. The row has to match both ID and LanguageID, so a region
            // with no entry in that language leaves RegionName unchanged.
            if (ID != 0)
            {
                string SqlQuery = "SELECT * FROM NL_Region WHERE region_id= @RegionId and fk_language_id = @LanguageId";
                SqlDataReader Reader = DB.ExecuteReader(SqlQuery, new SqlParameter("RegionId", ID), new SqlParameter("LanguageId", LanguageID));

                if (Reader.Read())
                {
                    // Only the name is taken from the row; Status keeps its current value.
                    RegionName = DBTools.ToString(Reader["region"]);
                }
                Reader.Close();
            }
        }

        #endregion
    }

    //Collection
    public class Regions : LoadableList<Region>
    {
        #region Constructors

        /// <summary>
        /// The second argument is an ORDER BY clause handed to the base, so the list comes sorted
        /// on the region column.
        /// </summary>
        public Regions()
            : base("NL_Region", "ORDER BY region")
        {
        }

        public Regions(int languageId, bool showAll)
            : base(languageId, showAll, "NL_Region", "ORDER BY region")
        {
        }

        #endregion

        #region Methods

        /// <summary>
        /// Builds one Region per row with all four columns filled.
        /// </summary>
        protected override Region ReadReaderToObject(System.Data.SqlClient.SqlDataReader reader)
        {
            Region region = new Region();
            region.ID = DBTools.ToInt32(reader["region_id"]);
            region.LanguageID = DBTools.ToInt32(reader["fk_language_id"]);
            region.RegionName = DBTools.ToString(reader["region"]);
            region.Status = DBTools.ToInt32(reader["status"]);

            return region;
        }

        #endregion
    }
}
