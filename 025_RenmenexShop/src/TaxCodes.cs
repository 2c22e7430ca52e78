namespace Renmenex.Shop
{
    #region Imports

    using System;
    using System.Collections.Generic;
    using System.Data.SqlClient;
    using Microsoft.ApplicationBlocks.Data;

    #endregion

    /// <summary>
    /// Descrizione di riepilogo per TaxCodes
    /// </summary>
    public class TaxCodes : System.Collections.CollectionBase
    {
        /// <summary>
        /// Gets or sets a value indicating whether [show all].
        /// </summary>
        /// <value><c>true</c> if [show all]; otherwise, <c>false</c>.</value>
        public bool ShowAll { get; set; }

        public TaxCodes()
        {
            // By default only tax codes with status 1 are loaded; set ShowAll before Load to
            // include every status.
            ShowAll = false;
        }

        /// <summary>
        /// Gets or sets the <see cref="Renmenex.Shop.TaxCode"/> at the specified index.
        /// </summary>
        /// <value></value>
        public TaxCode this[int index]
        {
            get
            {
                return ((TaxCode)base.List[index]);
            }
            set
            {
                base.List[index] = value;
            }
        }

        public void Add(TaxCode taxCode)
        {
            base.List.Add(taxCode);
        }

        public void Load()
        {
            string sql = "select * from SHOP_TaxCode";
            if (!ShowAll)
            {
                sql += " where status=1";
            }

            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, System.Data.CommandType.Text, sql))
            {

                // Load appends to the current contents without clearing them, so calling it twice
                // lists every code twice.
                while (dr.Read())
                {
                    TaxCode obj = new TaxCode();
                    obj.ID = DBTools.ToInt32(dr["taxcode_id"]);
                    obj.TaxRate = DBTools.ToDecimal(dr["TaxRate"]);
                    obj.Status = DBTools.ToInt32(dr["status"]);
                    obj.Type = DBTools.ToInt32(dr["TaxType"]);
                    Add(obj);
                }
            }
        }
    }
}
