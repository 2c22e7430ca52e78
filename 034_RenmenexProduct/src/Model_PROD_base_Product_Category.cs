/*
 * Stores and reads rows of PROD_base_Product_Category, each linking a product to a category with
 * an integer switch; the two lookup methods select switch 1 and switch 2 respectively. _Save calls
 * _Update when the row id is positive and _Create otherwise; both fill parameters through
 * _FillParams, and _Read loads a single row through _FillFields. _DeleteByProductID and the
 * lookups run inline SQL against the table, limited to rows with hide = 0. Each database method
 * closes the shared connection in a finally block and turns any exception into false or an empty
 * table.
 */
using Microsoft.ApplicationBlocks.Data;
using System;
using System.Web;
using System.Data.SqlClient;

namespace Renmenex.Product
{
    /// <summary>
    /// An instance holds one link row; _FillFields never sets __fk_language_id, so it keeps
    /// whatever the caller assigned.
    /// </summary>
    public class Model_PROD_base_Product_Category : ModelBase
    {
       /// <summary>
       /// Zero means a new row: _Save sends a zero or negative id to _Create, which overwrites it
       /// with the id from the insert procedure.
       /// </summary>
       private int mPROD_base_Product_Category_id;

        public int __PROD_base_Product_Category_id
        {
            get { return mPROD_base_Product_Category_id; }
            set { mPROD_base_Product_Category_id = value; }
        }
       private int mfk_PROD_base_Product_id;

        public int __fk_PROD_base_Product_id
        {
            get { return mfk_PROD_base_Product_id; }
            set { mfk_PROD_base_Product_id = value; }
        }
        private bool mactive;

        public bool __active
        {
            get { return mactive; }
            set { mactive = value; }
        }
        private int mfk_language_id;

        public int __fk_language_id
        {
            get { return mfk_language_id; }
            set { mfk_language_id = value; }
        }
       private int mfk_PROD_base_Category_id;

        public int __fk_PROD_base_Category_id
        {
            get { return mfk_PROD_base_Category_id; }
            set { mfk_PROD_base_Category_id = value; }
        }
        /// <summary>
        /// Stored as an int rather than a bool; the lookup methods filter on 1 and 2, and
        /// _DeleteByProductID removes rows with one given value.
        /// </summary>
        private int mproduct_accessories_switch;

        public int __product_accessories_switch
        {
            get { return mproduct_accessories_switch; }
            set { mproduct_accessories_switch = value; }
        }
    
        //===================================================
        public bool _Create()
        {
            bool status = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Product_Category", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // The new id comes back through the InputOutput parameter added in _FillParams, so
                // a later _Save on this object updates the row instead of inserting again.
                __PROD_base_Product_Category_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Product_Category_id"].Value);
                
                status = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                // The connection is closed even after an exception.
                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            return status;
        }
        //===================================================
        public bool _Update()
        {
            bool status = false;
            conn = DBManager.GetConnection();
            try
            {
                // Uses the same parameter set as the insert, keyed by the current id.
                cmd = new SqlCommand("udsp_PROD_Update_Product_Category", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                status = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            return status;
        }
        //===================================================
        public bool _Read( int product_category_id)
        {
            bool status = false;
            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Category", conn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_base_Product_Category_id", System.Data.SqlDbType.Int, product_category_id);
                    // The language field is passed here, although no save path sends it.
                    Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
                    reader = cmd.ExecuteReader();

                    // No matching row leaves every field untouched and returns false; only the
                    // first row is loaded.
                    if (reader.HasRows)
                    {
                        reader.Read();
                        _FillFields(reader);
                        status = true;
                    }
                    reader.Close();
                }
            }
            catch (Exception)
            {
                status = false;
            }
            finally
            {
                if (reader != null && !reader.IsClosed) reader.Close();

                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            return status;

        }
       
        //===================================================
        private void _FillParams(SqlCommand cmd)
        {
            parameterizeCommonInfo();
            
            // InputOutput: the current id goes in (0 for a new row) and the procedure's value
            // comes back for _Create to read.
            Utility.AddParam(cmd, "@PROD_base_Product_Category_id", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, mPROD_base_Product_Category_id);
            Utility.AddParam(cmd, "@fk_PROD_base_Product_id", System.Data.SqlDbType.Int, mfk_PROD_base_Product_id);

            Utility.AddParam(cmd, "@fk_PROD_base_Category_id", System.Data.SqlDbType.Int, mfk_PROD_base_Category_id);
            // No language id is added on insert or update; the language field reaches the database
            // only through _Read.
            Utility.AddParam(cmd, "@product_accessories_switch", System.Data.SqlDbType.Int, mproduct_accessories_switch);
            
                      
            Utility.AddParam(cmd, "@active", System.Data.SqlDbType.Bit, mactive);
 
        }
        //===================================================
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();
            // Column names must match the result of udsp_PROD_Select_Product_Category.
            mPROD_base_Product_Category_id = Utility.ToInt32(reader["PROD_base_Product_Category_id"]);
            mfk_PROD_base_Product_id = Utility.ToInt32(reader["fk_PROD_base_Product_id"]);
            mfk_PROD_base_Category_id = Utility.ToInt32(reader["fk_PROD_base_Category_id"]);
            mproduct_accessories_switch = Utility.ToInt32(reader["product_accessories_switch"]);
            
            mactive = Utility.ToBoolean(reader["active"]);
        }
        //===================================================
        //save
        public bool _Save()
        {
            //if it is a existing record, update it, else create it
            if (mPROD_base_Product_Category_id > 0)
            {
                // Example: after _Create has stored a new id, this branch handles every later
                // _Save on the same object.
                return this._Update();
            }
            else
            {
                return this._Create();
            }
        }

        /// <summary>
        /// Delete all categories of a product with the given switch type
        /// </summary>
        /// <param name="product_id"></param>
        /// <param name="switch_type"></param>
        /// <returns></returns>
        public bool _DeleteByProductID(int product_id, int switch_type)
        {
            bool status = false;
            conn = DBManager.GetConnection();
            try
            {


                // Removes matching rows with a DELETE instead of changing hide; rows whose hide is
                // not 0 stay. Example: product 7 with switch 2 removes every visible switch-2 link
                // of product 7, while its switch-1 links stay.
                string sql = @"delete from PROD_base_Product_Category 
            where hide = 0 and fk_PROD_base_Product_id = @product_id
            and product_accessories_switch = @switch_type";

                cmd = new SqlCommand(sql, conn);
                Utility.AddParam(cmd, "@product_id", System.Data.SqlDbType.Int, product_id);
                Utility.AddParam(cmd, "@switch_type", System.Data.SqlDbType.Int, switch_type);

                cmd.ExecuteNonQuery();


                // True even when no row matched, since the affected row count is not read.
                status = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            return status;
        }

        /// <summary>
        /// Return all categories that have relation to a certain product with switch type 1
        /// </summary>
        /// <param name="product_id"></param>
        /// <returns></returns>
        public System.Data.DataTable _GetProductCategoryByProductID(int product_id)
        {
            System.Data.DataTable dt = new System.Data.DataTable();
            try
            {

                // select * returns every table column, so the DataTable's columns follow the
                // table's schema; the switch value 1 is written into the SQL text, not passed as a
                // parameter.
                string sql = @"select * from PROD_base_Product_Category 
                    where  fk_PROD_base_Product_id = @product_id
                                and hide =0 
                    and product_accessories_switch =  1
                ";

                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand(sql, conn))
                {
                    Utility.AddParam(cmd, "@product_id", System.Data.SqlDbType.Int, product_id);
                    // Fill opens the closed connection for the query and closes it again; the
                    // finally block below covers the case where Fill throws.
                    System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                    da.Fill(dt);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            // An empty table stands for both no links and a failed query.
            return dt;
        }

        /// <summary>
        /// Return all categories that have relation to a certain product with switch type 2
        /// </summary>
        /// <param name="product_id"></param>
        /// <returns></returns>
        public System.Data.DataTable _GetAccessoriesCategoryByProductID(int product_id)
        {
            System.Data.DataTable dt = new System.Data.DataTable();
            try
            {

                // Identical to _GetProductCategoryByProductID except for the fixed switch value 2.
                string sql = @"select * from PROD_base_Product_Category 
                    where  fk_PROD_base_Product_id = @product_id
                                and hide =0 
                    and product_accessories_switch =  2
                ";

                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand(sql, conn))
                {
                    Utility.AddParam(cmd, "@product_id", System.Data.SqlDbType.Int, product_id);
                    System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                    da.Fill(dt);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            return dt;
        }
   
    }
}
