/*
 * Reads and writes retail codes in SHOP_RETAILCODE, each a decimal value with a status. RetailCode
 * uses ID -1 as an unset marker that makes Load and Delete do nothing, while Save sends the ID to
 * a stored procedure as is. RetailCodes loads all codes, or only those with status 1 unless
 * ShowAll is set, into a typed list, and unlike quantity units there is no language filter.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Data;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
    public class RetailCode
    {
        /// <summary>
        /// Stays -1 until set, and Save passes this field directly.
        /// </summary>
        private int mID = -1;
        public int ID
        {
            get
            {
                return mID;
            }
            set
            {
                mID = value;
            }
        }
        public decimal Retail_Code
        {
            get;
            set;
        }
        public int Status
        {
            get;
            set;
        }
        public void Delete()
        {
            if (this.ID > -1)
            {
                SqlParameter[] parameters = { new SqlParameter("Id", this.ID) };
                SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "delete from SHOP_RETAILCODE where retailcode_id= @Id ", parameters);
            }
        }
        public void Load()
        {
            if (this.ID > -1)
            {
                SqlParameter[] parameters = { new SqlParameter("Id", this.ID) };
                using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "select * from SHOP_RETAILCODE where retailcode_id= @Id ", parameters))
                {
                    // The properties stay as they were when no row has this id.
                    if (dr.Read())
                    {
                        this.Retail_Code = DBTools.ToDecimal(dr["retailcode"]);
                        this.Status = DBTools.ToInt32(dr["status"]);
                    }
                }
            }
        }
        public void Save()
        {
            // A new code is sent with @id = -1, and Retail_Code is bound as Decimal.
            SqlParameter[] parameters ={ new SqlParameter("@id", SqlDbType.Int){Value =this.mID},
                                         new SqlParameter("@status", SqlDbType.Int){Value=this.Status},
											new SqlParameter("@RetailCode", SqlDbType.Decimal){Value=this.Retail_Code}};
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveRetailCode", parameters);
        }
    }

    public class RetailCodes : System.Collections.CollectionBase
    {
        public bool ShowAll
        {
            get;
            set;
        }
        public RetailCodes()
        {
            this.ShowAll = false;
        }
        public RetailCode this[int index]
        {
            get { return (RetailCode)List[index]; }
            set { List[index] = value; }
        }
        public void Add(RetailCode retailCode)
        {
            List.Add(retailCode);
        }

        /// <summary>
        /// No parameters are needed, since the only variable part is the fixed status clause;
        /// results append to existing items.
        /// </summary>
        public void Load()
        {
            string sql = "select * from SHOP_RETAILCODE ";
            if (!ShowAll)
            {
                sql += " WHERE status=1 ";
            }
            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sql))
            {
                while (dr.Read())
                {
                    RetailCode code = new RetailCode();
                    code.ID = DBTools.ToInt32(dr["retailcode_id"]);
                    code.Retail_Code = DBTools.ToDecimal(dr["retailcode"]);
                    code.Status = DBTools.ToInt32(dr["status"]);
                    this.Add(code);
                }
            }
        }
    }
}
