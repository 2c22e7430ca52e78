/*
 * Represents one row of SHOP_QuantityPricing that links a product, a quantity and a price. Load
 * reads a row by ID into the properties, Save hands product, quantity and price to a stored
 * procedure, and Delete removes the row by ID.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
    public class QuantityPrice
    {
        /// <summary>
        /// Every value starts at 0, so ID already passes the &gt; -1 checks in Load and Delete
        /// before a real id is set.
        /// </summary>
        public QuantityPrice()
        {
            this.Price = 0;
            this.Quantity = 0;
            this.ProductID = 0;
            this.ID = 0;
        }
        public int ID
        {
            get;
            set;
        }
        public int ProductID
        {
            get;
            set;
        }
        public int Quantity
        {
            get;
            set;
        }
        public double Price
        {
            get;
            set;
        }
        public string PriceFormat
        {
            get
            {
                // 1234.5 gives 1,234.50 and 0.5 gives 0.50; the separators follow the current
                // culture.
                return this.Price.ToString("###,###,##0.00");
            }
        }
        public void Load()
        {
            if (this.ID > -1)
            {
                SqlParameter[] parameters = { new SqlParameter("Id", this.ID) };
                using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "select * from SHOP_QuantityPricing where quantitypricing_id= @Id ", parameters))
                {
                    // If no row matches, the properties keep their previous values.
                    if (dr.Read())
                    {
                        this.ProductID = DBTools.ToInt32(dr["product_id"]);
                        this.Quantity = DBTools.ToInt32(dr["quantity"]);
                        this.Price = DBTools.ToDouble(dr["price"]);
                    }
                }
            }
        }
        public void Save()
        {
            // ID is not passed, so the procedure gets only product, quantity, price and a fixed
            // @type of 1; Price is sent as Decimal.
            SqlParameter[] parameters ={ new SqlParameter("@product_id", SqlDbType.Int){Value =ProductID},
                                         new SqlParameter("@quantity", SqlDbType.Int){Value=this.Quantity},
											new SqlParameter("@price", SqlDbType.Decimal){Value=this.Price},
										 new SqlParameter("@type", SqlDbType.Int){Value=1}};
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveQuantityPricing", parameters);
        }

        public void Delete()
        {
            if (this.ID > -1)
            {
                SqlParameter[] parameters = { new SqlParameter("Id", this.ID) };
                SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "delete from SHOP_QUANTITYPRICING where quantityPricing_id= @Id ", parameters);
            }
        }
    }
}
