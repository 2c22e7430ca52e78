/*
 * Saves one product category and its place in a category tree through SQL Server stored
 * procedures, and returns category lists as DataTables. _Save calls _Update when the category id
 * is positive and _Create otherwise; both send the fields through _FillParams, and _Read loads one
 * row back through _FillFields. A category's parent and position live in a separate relation
 * table: _Create adds a relation row when a parent id is set, and _CreateRelation and _Delete then
 * call _UpdatePosition to renumber that parent's children. Each database method puts its command
 * in the shared cmd field, catches every exception and reports failure only as false or an empty
 * table.
 */
using Microsoft.ApplicationBlocks.Data;
using System;
using System.Web;
using System.Data.SqlClient;

namespace Renmenex.Product
{
    /// <summary>
    /// An instance is stateful: _Read and the list methods pass the __fk_language_id field rather
    /// than taking a language argument, so that field must be set before they are called.
    /// </summary>
    public class Model_PROD_base_Category : ModelBase
    {
       /// <summary>
       /// Zero means not yet stored; _Save treats any value above zero as an existing category, and
       /// _Create overwrites this field with the id returned by the insert procedure.
       /// </summary>
       private int mPROD_base_Category_id;

        public int __PROD_base_Category_id
        {
            get { return mPROD_base_Category_id; }
            set { mPROD_base_Category_id = value; }
        }
       /// <summary>
       /// Id of the name row that goes with the language id; it is sent as an InputOutput parameter
       /// and _Create overwrites it with the value the procedure returns.
       /// </summary>
       private int mPROD_base_Category_Name_id;

        public int __PROD_base_Category_Name_id
        {
            get { return mPROD_base_Category_Name_id; }
            set { mPROD_base_Category_Name_id = value; }
        }
       private int mfk_language_id;

        public int __fk_language_id
        {
            get { return mfk_language_id; }
            set { mfk_language_id = value; }
        }
        private bool mactive;

        public bool __active
        {
            get { return mactive; }
            set { mactive = value; }
        }
        private bool mcategory_product;

        public bool __category_product
        {
            get { return mcategory_product; }
            set { mcategory_product = value; }
        }
        private bool mcategory_accessories;

        public bool __category_accessories
        {
            get { return mcategory_accessories; }
            set { mcategory_accessories = value; }
        }
        private string mcategoryName;

        public string __categoryName
        {
            get { return mcategoryName; }
            set { mcategoryName = value; }
        }
        private int mcategory_nr;

        public int __category_nr
        {
            get { return mcategory_nr; }
            set { mcategory_nr = value; }
        }
        private string mdescription;

        public string __description
        {
            get { return mdescription; }
            set { mdescription = value; }
        }
        private string mimage;

        public string __image
        {
            get { return mimage; }
            set { mimage = value; }
        }
        /// <summary>
        /// Filled only by _FillFields from the select procedure's result; no save path sends it
        /// back.
        /// </summary>
        private string mparentCategoryName;

        public string __parentCategoryName
        {
            get { return mparentCategoryName; }
            set { mparentCategoryName = value; }
        }
        /// <summary>
        /// _Create adds a relation row only when this is above zero, and _Delete renumbers the
        /// children of whatever parent this holds, so it must hold the current parent before a
        /// delete.
        /// </summary>
        private int mfk_PROD_base_Category_id_parent;

        public int __fk_PROD_base_Category_id_parent
        {
            get { return mfk_PROD_base_Category_id_parent; }
            set { mfk_PROD_base_Category_id_parent = value; }
        }

        /// <summary>
        /// Used only when _Create passes it to _CreateRelation; _FillParams does not send it, so
        /// _Update leaves the stored order unchanged.
        /// </summary>
        private int mposition;

        public int __position
        {
            get { return mposition; }
            set { mposition = value; }
        }



        //===================================================
        public bool _Create()
        {
            bool status = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Category", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // The new ids come back through the InputOutput parameters that _FillParams added.
                // They are read here, before _CreateRelation, because that call replaces the
                // shared cmd field with its own command.
                __PROD_base_Category_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Category_id"].Value);
                __PROD_base_Category_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Category_Name_id"].Value);
    
                //Also add id to relation table
                if (mfk_PROD_base_Category_id_parent > 0)
                {

                    // Example: a new category with parent 5 and position 2 gets a relation row
                    // under 5 at position 2, then the children of 5 are renumbered 1..n. The
                    // return value of this call is not checked, so status depends on the insert
                    // and the id read-back.
                    _CreateRelation(mfk_PROD_base_Category_id_parent, __PROD_base_Category_id, mposition);

                }

                status = true;

            }
            catch (Exception)
            {
            }

            // False means some step threw; the exception itself is discarded.
            return status;
        }
        //===================================================
        public bool _Update()
        {
            bool status = false;
            conn = DBManager.GetConnection();
            try
            {
                // _FillParams sends the same fields as for an insert, keyed by the current id;
                // parent and position are not among them, so the relation row stays as it is.
                cmd = new SqlCommand("udsp_PROD_Update_Category", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                status = true;

            }
            catch (Exception)
            {
            }

            return status;
        }
        //===================================================
        public bool _Read( int Category_id)
        {
            bool status = false;
            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Category", conn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_base_Category_id", System.Data.SqlDbType.Int, Category_id);
                    // Because the language comes from the field, the name and description returned
                    // are in whichever language was set beforehand.
                    Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
                    reader = cmd.ExecuteReader();

                    // An unknown id yields no rows and a false result, leaving every field as it
                    // was; if several rows come back, only the first is loaded.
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
                // The finally block closes the reader and the connection even when the query
                // throws.
                if (reader != null && !reader.IsClosed) reader.Close();

                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            return status;

        }
        //===================================================
        public bool _Delete()
        {
            bool status = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Category", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                // The delete is keyed by the id field, so _Read or the id setter must have run
                // first.
                Utility.AddParam(cmd, "@PROD_base_Category_id", System.Data.SqlDbType.Int, mPROD_base_Category_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", System.Data.SqlDbType.Int, mfk_Contact_Id_Modified);
                // After the delete, the siblings under the parent field are renumbered; with that
                // field at 0 the renumbering runs over the relation rows whose parent id is 0.
                cmd.ExecuteNonQuery();

                //update position
                _UpdatePosition(mfk_PROD_base_Category_id_parent);

                status = true;

            }
            catch (Exception)
            {
            }

            return status;
        }
        //===================================================

        public System.Data.DataTable _GetAccessoriesCategories(int parent_category_id)
        {
            // On failure the method returns this empty table, not null, so a caller cannot tell an
            // error from a parent with no matching children.
            System.Data.DataTable dt = new System.Data.DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Categories_Of_Accessories", conn))
                {

                    Utility.AddParam(cmd, "@parent_id", System.Data.SqlDbType.Int, parent_category_id);
                    Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    // SqlDataAdapter.Fill opens the connection itself if it is closed and returns
                    // it to its prior state afterwards.
                    System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                    da.Fill(dt);

                }
            }
            catch (Exception)
            {
            }

            return dt;
        }

        //===================================================

        public System.Data.DataTable _GetProductCategories(int parent_category_id)
        {
            // Same shape as _GetAccessoriesCategories; only the procedure differs.
            System.Data.DataTable dt = new System.Data.DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Categories_Of_Product", conn))
                {

                    Utility.AddParam(cmd, "@parent_id", System.Data.SqlDbType.Int, parent_category_id);
                    Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                    da.Fill(dt);

                }
            }
            catch (Exception)
            {
            }

            return dt;
        }
        //===================================================
        private void _FillParams(SqlCommand cmd)
        {
            parameterizeCommonInfo();

            // InputOutput: the current id goes in (0 for a new row) and the procedure's value
            // comes back, which _Create reads after execution.
            Utility.AddParam(cmd, "@PROD_base_Category_id", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, mPROD_base_Category_id);
            Utility.AddParam(cmd, "@category_product", System.Data.SqlDbType.Bit, mcategory_product);
            Utility.AddParam(cmd, "@category_accessories", System.Data.SqlDbType.Bit, mcategory_accessories);
            Utility.AddParam(cmd, "@active", System.Data.SqlDbType.Bit, mactive);
            Utility.AddParam(cmd, "@category_nr", System.Data.SqlDbType.Int, mcategory_nr);
            Utility.AddParam(cmd, "@image", System.Data.SqlDbType.NVarChar, mimage);

            // Also InputOutput; this name id and the language, name and description parameters
            // after it describe the language-specific row.
            Utility.AddParam(cmd, "@PROD_base_Category_Name_id", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, mPROD_base_Category_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
            Utility.AddParam(cmd, "@categoryName", System.Data.SqlDbType.NVarChar, mcategoryName);
            Utility.AddParam(cmd, "@description", System.Data.SqlDbType.NVarChar, mdescription);

        }
        //===================================================
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();
            // Column names must match the result of udsp_PROD_Select_Category; position, parent id
            // and parent name are filled only from that result.
            mPROD_base_Category_id = Utility.ToInt32(reader["PROD_base_Category_id"]);
            mcategory_product = Utility.ToBoolean(reader["category_product"]);
            mcategory_accessories = Utility.ToBoolean(reader["category_accessories"]);
            mcategory_nr = Utility.ToInt32(reader["category_nr"]);
            mcategoryName = Utility.ToString(reader["categoryName"]);
            mdescription = Utility.ToString(reader["description"]);
            mimage = Utility.ToString(reader["image"]);
            mactive = Utility.ToBoolean(reader["active"]);
            mposition = Utility.ToInt32(reader["position"]);
            mfk_PROD_base_Category_id_parent = Utility.ToInt32(reader["fk_PROD_base_Category_id_parent"]);
            mparentCategoryName = Utility.ToString(reader["parentCategoryName"]);

        }
        //===================================================
        //save
        public bool _Save()
        {
            //if it is a existing record, update it, else create it
            if (mPROD_base_Category_id > 0)
            {
                // Example: a fresh object with id 0 goes to _Create, which stores the new id, so a
                // second _Save on the same object takes this branch.
                return this._Update();
            }
            else
            {
                // A zero or negative id reaches this branch.
                return this._Create();
            }
        }


        //===================================================
        public System.Data.DataTable _GetTreeByLevel(int parent_category_id)
        {
            // Returns what the tree procedure yields for this parent and the language field, or an
            // empty table on error.
            System.Data.DataTable dt = new System.Data.DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Get_Categories_Tree", conn))
                {

                    Utility.AddParam(cmd, "@parent_id", System.Data.SqlDbType.Int, parent_category_id);
                    Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

                    System.Data.SqlClient.SqlDataAdapter da = new System.Data.SqlClient.SqlDataAdapter(cmd);
                    da.Fill(dt);

                }
            }
            catch (Exception)
            {
            }

            return dt;
        }
        //===================================================
        public bool _CreateRelation(int parent_id, int child_id, int position)
        {
            bool status = false;
            // Reassigns the shared conn and cmd fields, so when _Create calls this method those
            // fields no longer hold the insert command afterwards.
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Category_Relation", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                parameterizeCommonInfo();
                Utility.AddParam(cmd, "@fk_PROD_base_Category_id_parent", System.Data.SqlDbType.Int, parent_id);
                Utility.AddParam(cmd, "@fk_PROD_base_Category_id_child", System.Data.SqlDbType.Int, child_id);
                // The given position is stored as passed; the _UpdatePosition call that follows
                // turns it into a consecutive rank.
                Utility.AddParam(cmd, "@position", System.Data.SqlDbType.Int, position);
                cmd.ExecuteNonQuery();


                //update position
                _UpdatePosition(parent_id);


                // Reached only after both the insert and the renumbering call return;
                // _UpdatePosition reports its own failure only through a return value that is not
                // checked here.
                status = true;

            }
            catch (Exception)
            {
            }

            return status;
        }
        /// <summary>
        /// Check if the new added category is existed in the database
        /// </summary>
        /// <param name="current_category_id"></param>
        /// <param name="parent_id"></param>
        /// <param name="lang_id"></param>
        /// <param name="name"></param>
        /// <returns></returns>
        public bool _IsExist(int current_category_id, int parent_id, int lang_id, string name)
        {
            bool status = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Check_Exist_Category", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@id", System.Data.SqlDbType.Int, current_category_id);
                Utility.AddParam(cmd, "@parent_id", System.Data.SqlDbType.Int, parent_id);
                Utility.AddParam(cmd, "@lang_id", System.Data.SqlDbType.Int, lang_id);
                Utility.AddParam(cmd, "@name", System.Data.SqlDbType.NVarChar, name);

                object check_exist_result = cmd.ExecuteScalar();
                // Convert.ToInt32 gives 0 for a null result and throws on DBNull, which the catch
                // turns into false; any positive value counts as existing. A database error also
                // returns false, the same as not found.
                if (System.Convert.ToInt32(check_exist_result) > 0)
                {
                    status = true;
                }

            }
            catch (Exception)
            {
            }

            return status;
        }

        /// <summary>
        /// Update position
        /// </summary>
        /// <param name="parent_id"></param>
        /// <returns></returns>
        public bool _UpdatePosition(int parent_id)
        {
            bool status = false;

            // Renumbers the visible (hide = 0) relation rows under one parent as 1, 2, 3 … in
            // their current order, breaking position ties by the older date_Modified first.
            // Example: positions 1, 3, 3 become 1, 2, 3, with the earlier-modified of the two 3s
            // getting 2. Rows whose hide is not 0 keep their position.
            string sql_update = @"
update 
PROD_base_Category_Relation

set position = num
from PROD_base_Category_Relation d1
inner join 
(
select 
PROD_base_Category_Relation_id,
position,
row_number() over (order by position asc, date_Modified asc) as num

from PROD_base_Category_Relation
where 
    hide = 0 
and fk_PROD_base_Category_id_parent = @parent_id
) as d2

on d1.PROD_base_Category_Relation_id = d2.PROD_base_Category_Relation_id


";

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand(sql_update, conn);
                // The SQL text itself is constant; only the parent id is passed as a parameter.
                Utility.AddParam(cmd, "@parent_id", System.Data.SqlDbType.Int, parent_id);
                cmd.ExecuteNonQuery();
                status = true;

            }
            catch (Exception)
            {
            }

            return status;
        }
       
    }
}
