/*
 * Data-access model for accessory links between an owning product and an accessory product, each
 * link with a category, position, active flag and language. Reads and writes go through stored
 * procedures on DBManager's per-thread connection, with parameters built by Utility.AddParam and
 * rows copied into the fields by _FillFields. _Save chooses _Create or _Update by the id. Create,
 * update and delete each close the connection and then call _UpdatePosition, which fetches the
 * same connection again and renumbers the owning product's accessory positions. Every method
 * catches its exceptions and reports failure only as false or a possibly empty DataTable.
 */
using System.Web;
using System.Data.SqlClient;
using System.Data;
using System;
using System.Web.UI.WebControls;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;



/// <summary>
/// Summary description for Model_PROD_base_Product_Accessories
/// </summary>

namespace Renmenex.Product
{
    public class Model_PROD_base_Product_Accessories : ModelBase
    {
        // - Variables
        private int mPROD_base_Product_Accessories_id;
        /// <summary>
        /// Owning product; it is also the product whose positions _UpdatePosition renumbers after
        /// create, update and delete.
        /// </summary>
        private int mfk_PROD_base_Product_id;
        private int mfk_PROD_base_Product_id_Accessories;
        private int mfk_PROD_base_Category_id;
        private bool mactive;
        private int mposition;
        /// <summary>
        /// Sent with every select, so set it before _Read or the list methods. Left at 0 it is sent
        /// as 0, because AddParam turns only int.MinValue into NULL.
        /// </summary>
        private int mfk_language_id;

        /// <summary>
        /// The accessory's name and number are only filled from the accessories_name and
        /// accessories_nr columns by _FillFields; _FillParams never sends them.
        /// </summary>
        private string mfk_PROD_base_Product_id_Accessories_Name;
        private string mfk_PROD_base_Product_id_Accessories_Nr;



        #region Properties declaration
        public int __PROD_base_Product_Accessories_id
        {
            get { return mPROD_base_Product_Accessories_id; }
            set { mPROD_base_Product_Accessories_id = value; }
        }

        public int __fk_PROD_base_Product_id
        {
            get { return mfk_PROD_base_Product_id; }
            set { mfk_PROD_base_Product_id = value; }
        }

        public int __fk_PROD_base_Product_id_Accessories
        {
            get { return mfk_PROD_base_Product_id_Accessories; }
            set { mfk_PROD_base_Product_id_Accessories = value; }
        }

        public bool __active
        {
            get { return mactive; }
            set { mactive = value; }
        }

        public int __fk_language_id
        {
            get { return mfk_language_id; }
            set { mfk_language_id = value; }
        }

        

        public int __position
        {
            get { return mposition; }
            set { mposition = value; }
        }

        public int __fk_PROD_base_Category_id
        {
            get { return mfk_PROD_base_Category_id; }
            set { mfk_PROD_base_Category_id = value; }
        }


        public string __fk_PROD_base_Product_id_Accessories_Name
        {
            get { return mfk_PROD_base_Product_id_Accessories_Name; }
            set { mfk_PROD_base_Product_id_Accessories_Name = value; }
        }

        public string __fk_PROD_base_Product_id_Accessories_Nr
        {
            get { return mfk_PROD_base_Product_id_Accessories_Nr; }
            set { mfk_PROD_base_Product_id_Accessories_Nr = value; }
        }
        #endregion


        #region Method _Create
        /// <summary>
        /// Inserts through the insert procedure. The id goes as an InputOutput parameter and is
        /// read back afterwards, so a later _Save updates instead of inserting again. The
        /// connection is closed before _UpdatePosition, which reopens and closes the same
        /// per-thread connection itself. Returns true once the insert ran; the renumbering result
        /// is not checked.
        /// </summary>
        public bool _Create()
        {
            bool ret = false;

            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Product_Accessories", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                _FillParams(cmd);
                cmd.ExecuteNonQuery();
                __PROD_base_Product_Accessories_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Product_Accessories_id"].Value);
                conn.Close();
                _UpdatePosition(mfk_PROD_base_Product_id);
                ret = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                // Reached on every path: if a step throws before Close, the connection is still
                // open here and gets closed.
                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return ret;
        }
        #endregion

        #region Method _Update
        /// <summary>
        /// Same sequence as _Create but with the update procedure; the id is still sent as
        /// InputOutput but is not read back.
        /// </summary>
        public bool _Update()
        {
            bool ret = false;

            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Product_Accessories", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                _FillParams(cmd);
                cmd.ExecuteNonQuery();
                conn.Close();
                _UpdatePosition(mfk_PROD_base_Product_id);
                ret = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return ret;
        }
        #endregion

        #region Method _Read
        /// <summary>
        /// Loads one link by id into the fields, reading only the first row. Returns false when the
        /// procedure yields no row or anything throws.
        /// </summary>
        public bool _Read(int product_accessories_id)
        {
            bool ret = false;
            try
            {
                conn = DBManager.GetConnection();
                // The using disposes the command. The reader and connection are closed in finally,
                // which also covers an exception raised between ExecuteReader and the Close inside
                // the block.
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Accessories", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_base_Product_Accessories_id", SqlDbType.Int, product_accessories_id);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
                    reader = cmd.ExecuteReader();
                    if (reader.HasRows)
                    {
                        reader.Read();
                        _FillFields(reader);
                        ret = true;
                    }
                    reader.Close();
                }
            }
            catch (Exception)
            {
                ret = false;
            }
            finally
            {
                if (reader != null && !reader.IsClosed)
                    reader.Close();

                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return ret;
        }
        #endregion

        #region Method _GetProductAccessoriesByProductID
        /// <summary>
        /// Returns every accessory row of a product in the current language as a DataTable.
        /// Exceptions are caught here, so the table may simply come back empty.
        /// </summary>
        public DataTable _GetProductAccessoriesByProductID(int product_id)
        {
            DataTable dt = new DataTable();

            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Accessories_By_Product_ID", conn))
                {
                    Utility.AddParam(cmd, "@product_id", SqlDbType.Int, product_id);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int,mfk_language_id);
                    cmd.CommandType = CommandType.StoredProcedure;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    da.Fill(dt);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return dt;
        }

        #endregion

        

        #region Method _Delete
        /// <summary>
        /// Deletes the link with the current id, also passing the modifying contact id, then
        /// renumbers the remaining links of mfk_PROD_base_Product_id. That field must still hold
        /// the owning product, for instance after _Read.
        /// </summary>
        public bool _Delete()
        {
            bool ret = false;

            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Product_Accessories", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                Utility.AddParam(cmd, "@PROD_base_Product_Accessories_id", SqlDbType.Int, mPROD_base_Product_Accessories_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);
                cmd.ExecuteNonQuery();
                conn.Close();
                _UpdatePosition(mfk_PROD_base_Product_id);
                ret = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return ret;
        }
        #endregion

        /// <summary>
        /// Builds the parameter set shared by create and update. The id is InputOutput so the
        /// insert procedure can return the new id; an id of 0 is sent as 0, not NULL.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            parameterizeCommonInfo();
            Utility.AddParam(cmd, "@PROD_base_Product_Accessories_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_base_Product_Accessories_id);
            Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, mfk_PROD_base_Product_id);
            Utility.AddParam(cmd, "@fk_PROD_base_Product_id_Accessories", SqlDbType.Int, mfk_PROD_base_Product_id_Accessories);
            Utility.AddParam(cmd, "@fk_PROD_base_Category_id", SqlDbType.Int, mfk_PROD_base_Category_id);
            Utility.AddParam(cmd, "@position", SqlDbType.Int, mposition);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, mactive);
        }

        /// <summary>
        /// Copies the current reader row into the fields. The column names must match what the
        /// select procedures return, including the joined accessories_name and accessories_nr.
        /// DBNull becomes 0, false or an empty string through Utility.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();

            mPROD_base_Product_Accessories_id = Utility.ToInt32(reader["PROD_base_Product_Accessories_id"]);
            mfk_PROD_base_Product_id = Utility.ToInt32(reader["fk_PROD_base_Product_id"]);
            mfk_PROD_base_Product_id_Accessories = Utility.ToInt32(reader["fk_PROD_base_Product_id_Accessories"]);
            mfk_PROD_base_Category_id = Utility.ToInt32(reader["fk_PROD_base_Category_id"]);
            mposition = Utility.ToInt32(reader["position"]);
            mactive = Utility.ToBoolean(reader["active"]);

            mfk_PROD_base_Product_id_Accessories_Name = Utility.ToString(reader["accessories_name"]);
            mfk_PROD_base_Product_id_Accessories_Nr = Utility.ToString(reader["accessories_nr"]);
            
        }

        /// <summary>
        /// Updates for a positive id and creates otherwise. For example, a new object with id 0 is
        /// inserted and gets its id back, so a second _Save then updates it.
        /// </summary>
        public bool _Save()
        {
            if (mPROD_base_Product_Accessories_id > 0)
                return _Update();
            else
                return _Create();
        }

        /// <summary>
        /// Renumbers position to 1, 2, 3 and so on for the product's visible links whose accessory
        /// product is not hidden and has accessories_switch = 1. Rows are ordered by current
        /// position, then by date_Modified; the left join to the category table drops no rows.
        /// Example: positions 4, 4 and 10, with the first 4 modified earlier, become 1, 2 and 3.
        /// Hidden links, and links to hidden or switched-off products, keep their old position.
        /// Returns false if the statement throws.
        /// </summary>
        public bool _UpdatePosition(int product_id)
        {
            bool ret = false;
            string sql = @"
update 
PROD_base_Product_Accessories

set position = num
from PROD_base_Product_Accessories d1
inner join 
(
select 
pa.PROD_base_Product_Accessories_id,
pa.position,
row_number() over (order by pa.position asc, pa.date_Modified asc) as num

from PROD_base_Product_Accessories pa

inner join PROD_base_Product a
on (a.PROD_base_Product_id = pa.fk_PROD_base_Product_id_Accessories 
	and a.hide = 0
	and a.accessories_switch = 1
	)


left join PROD_base_Category c
on (c.PROD_base_Category_id = pa.fk_PROD_base_Category_id 
	and c.hide = 0
	and c.category_accessories = 1
	)


where pa.hide = 0
and pa.fk_PROD_base_Product_id = @fk_PROD_base_Product_id

) as d2

on d1.PROD_base_Product_Accessories_id = d2.PROD_base_Product_Accessories_id


";

            conn = DBManager.GetConnection();

            try
            {
                // CommandType stays at its Text default because this is an inline statement, not a
                // procedure.
                cmd = new SqlCommand(sql, conn);
                Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, product_id);
                cmd.ExecuteNonQuery();
                ret = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return ret;
        }

        #region Method _GetAccessoriesByCategoryID
        /// <summary>
        /// Searches accessories by a category list, a name and a number in the current language.
        /// category_id_list is sent as a single varchar string, and a null name or number is sent
        /// as NULL through AddParam.
        /// </summary>
        public DataTable _GetAccessoriesByCategoryID(string category_id_list, string accessories_name, string accessories_nr)
        {
            DataTable dt = new DataTable();

            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Accessories_By_Category_ID", conn))
                {
                    Utility.AddParam(cmd, "@category_id", SqlDbType.VarChar, category_id_list);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
                    Utility.AddParam(cmd, "@accessories_name", SqlDbType.NVarChar, accessories_name);
                    Utility.AddParam(cmd, "@accessories_nr", SqlDbType.NVarChar, accessories_nr);
                    
                    cmd.CommandType = CommandType.StoredProcedure;
                    SqlDataAdapter da = new SqlDataAdapter(cmd);
                    da.Fill(dt);
                }
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return dt;
        }

        #endregion
    }
}
