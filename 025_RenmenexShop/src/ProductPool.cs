/*
 * Represents one product pool, a row in SHOP_ProductPool that products point to through their
 * poolNr. Load and Save read and write the description by ID. Products reads the member products
 * on each access, ordered by pool position, and Delete removes the pool and detaches its products.
 */
using System.Data;
using System.Data.SqlClient;
using System.Web;

using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
	#region ProductPool
	public class ProductPool
	{
		#region constructor ProductPool
		public ProductPool()
		{

		}
		#endregion constructor ProductPool

		#region access methods
        public string Description { get; set; }
        public int ID { get; set; }
        public Products Products
        {
            get { return LoadProducts(); }
        }
		#endregion access methods
		
		#region common methods
		
		/// <summary>
		/// Any ID of 0 or more is queried; if no row matches, ID and Description stay as they were.
		/// </summary>
		public void Load()
		{	
			//back with no change, if wrong id
			if ( this.ID > -1)
			{
				string strSQL = "select * from SHOP_ProductPool where productpool_id= @ProdPoolId ";
						
				using( SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSQL,
					new SqlParameter[]{new SqlParameter("ProdPoolId",this.ID)}))
				{
					if (dr.Read())
					{
						this.ID = DBTools.ToInt32(dr["productpool_id"]);
                        Description = DBTools.ToString(dr["description"]);
					}
				}				
			}
		}

        /// <summary>
        /// Runs on every read of Products: one query gets the member IDs ordered by poolPosition,
        /// then each member gets a full Product.Load. Each product uses the default language set by
        /// its constructor.
        /// </summary>
        private Products LoadProducts()
        {
            Products allProducts = new Products();
            string strSQL = "select product_id from SHOP_Product where poolNr= @PoolNr order by poolPosition asc ";

            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSQL,
                new SqlParameter[] { new SqlParameter("PoolNr", this.ID)}))
            {
                while (dr.Read())
                {
                    Product product = new Product();
                    int prodid = DBTools.ToInt32(dr["product_id"]);
                    
                    product.ID = prodid;                    
                    product.Load();

                    allProducts.Add(product);
                }
            }

            return allProducts;
        }
		
		public void Save()
		{
			SqlParameter[] parameter={
				new SqlParameter("@id",SqlDbType.Int),	
                new SqlParameter("@description",SqlDbType.VarChar)
			};

			// The ID goes in and the value the procedure returns is written back, which gives a
			// new pool its ID.
			parameter[0].Direction=ParameterDirection.InputOutput;
			parameter[0].Value=this.ID;
            parameter[1].Value = Description;
			
			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveProductPool", parameter);
			this.ID= DBTools.ToInt32(parameter[0].Value);
		}
		
		public void Delete()
		{	
			if (this.ID > -1)
			{
				SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "delete from SHOP_ProductPool where productPool_id= @PoolId ",
				new SqlParameter[]{new SqlParameter("PoolId",this.ID)});

                // After the pool row is removed, every product still pointing at it gets poolNr 0,
                // which Product treats as no pool.
                SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "update SHOP_PRODUCT set poolNr=0 where poolNr= @PoolId ",
                new SqlParameter[] { new SqlParameter("PoolId", this.ID) });
			}
		}
		#endregion common methods
	}	
	#endregion ProductPool
}
