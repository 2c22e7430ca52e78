/*
 * Lists product pools from SHOP_ProductPool as ProductPool objects, optionally narrowed by a text
 * filter held in Description.
 */
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;


namespace Renmenex.Shop
{  
	#region ProductPools
    public class ProductPools : CollectionBase
    {
        public string Description { get; set; }

        public ProductPool this[int index]
        {
            get
            {
                return (ProductPool)List[index];
            }
            set
            {
                List[index] = value;
            }
        }
      
        public void Add(ProductPool productPool)
        {
            List.Add(productPool);
        }

        public void Load()
        {
            var paramList = new List<SqlParameter>();
            var strSql = "select * from SHOP_ProductPool ";

            // With no filter, every pool is read. Otherwise the description must contain the
            // filter text somewhere, because the parameter is wrapped in wildcards inside the SQL.
            // Results are appended without clearing the list, so calling Load again adds
            // duplicates.
            if (!string.IsNullOrEmpty(Description))
            {
                strSql += " where description like '%' + @Description + '%'";
                paramList.Add(new SqlParameter("Description", Description));
            }

            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql, paramList.ToArray()))
            {
                while (dr.Read())
                {
                    ProductPool productPool = new ProductPool();
                    productPool.ID = DBTools.ToInt32(dr["productpool_id"]);
                    productPool.Description = DBTools.ToString(dr["description"]);
                    Add(productPool);
                }
            }
        }
    }
	#endregion ProductPools
}
