namespace Renmenex.Shop
{
    #region Imports

    using System;
    using System.Data;
    using System.Data.SqlClient;

    #endregion

    /// <summary>
    /// Descrizione di riepilogo per TaxCode
    /// </summary>
    public class TaxCode
    {
        /// <summary>
        /// Gets or sets the ID.
        /// </summary>
        /// <value>The ID.</value>
        public int ID { get; set; }

        /// <summary>
        /// Gets or sets the tax rate.
        /// </summary>
        /// <value>The tax rate.</value>
        public decimal TaxRate { get; set; }

        /// <summary>
        /// Gets or sets the status.
        /// </summary>
        /// <value>The status.</value>
        public int Status { get; set; }

        /// <summary>
        /// Gets or sets the type of the tax.
        /// </summary>
        /// <value>The type of the tax.</value>
        public int Type { get; set; }

        public TaxCode()
        {
            // -1 marks a tax code not yet stored; Delete and Load do nothing while ID is -1 or
            // lower.
            ID = -1;
        }

        public void Save()
        {
            // Type is not passed, so saving never changes the tax type; the stored procedure
            // receives only id, status and rate.
            SqlParameter[] myParams = new SqlParameter[] 
            {
                new SqlParameter("@id", SqlDbType.Int) {Value = ID},
                new SqlParameter("@status", SqlDbType.Int) {Value = Status},
                new SqlParameter("@TaxRate", SqlDbType.Decimal) {Value = TaxRate}
            };

            Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(DBTools.DSN,
                CommandType.StoredProcedure, "SHOP_SaveTaxCode", myParams);
        }

        public void Delete()
        {
            if (ID > -1)
            {
                Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteNonQuery(DBTools.DSN,
                    CommandType.Text, @"delete from SHOP_TaxCode where taxcode_id= @Id ",
                    new SqlParameter("Id", ID));
            }
        }

        public void Load()
        {
            // Load leaves all properties untouched when ID is -1 or no row matches.
            if (ID > -1)
            {
                using (SqlDataReader dr = Microsoft.ApplicationBlocks.Data.SqlHelper.ExecuteReader(DBTools.DSN,
                    CommandType.Text, @"select * from SHOP_TaxCode where taxcode_id= @Id ",
                    new SqlParameter("Id", ID)))
                {
                    // Only the first matching row is read; taxcode_id is used as a unique key.
                    if (dr.Read())
                    {
                        TaxRate = DBTools.ToDecimal(dr["taxrate"]);
                        Status = DBTools.ToInt32(dr["status"]);
                        Type = DBTools.ToInt32(dr["taxType"]);
                    }
                }
            }
        }
    }
}
