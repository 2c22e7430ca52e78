/*
 * Stores and loads links between a product and a download through SQL Server stored procedures,
 * one link per instance. Public properties hold the row's values; _Save chooses _Create or _Update
 * from the key, and _Read fills the object from the first returned row. Create, update and delete
 * each run _UpdatePosition afterwards to renumber the product's download positions. Every database
 * method takes its own connection, keeps it in the conn, cmd and reader members inherited from
 * ModelBase, and closes it in a finally block. Errors are caught and reported only as a false
 * result or an empty table.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;

namespace Renmenex.Product
{
    public class Model_PROD_base_Product_Download : ModelBase
    {
        /// <summary>
        /// Key of the link row. A value of 0 or below means the row is not stored yet, so _Save
        /// sends the object to _Create.
        /// </summary>
        private int mPROD_base_Product_Download_id = 0;
        private int mfk_PROD_base_Product_id = 0;
        private int mfk_PROD_base_download_id = 0;
        /// <summary>
        /// The __active, __position and __fk_language_id values are neither sent by _FillParams or
        /// _Update nor filled by _FillFields, so they hold only what callers assign.
        /// </summary>
        private bool mactive = false;
        private int mposition = 0;
        private int mfk_language_id = 0;

        public int __PROD_base_Product_Download_id
        {
            get { return mPROD_base_Product_Download_id; }
            set { mPROD_base_Product_Download_id = value; }
        }
        public int __fk_PROD_base_Product_id
        {
            get { return mfk_PROD_base_Product_id; }
            set { mfk_PROD_base_Product_id = value; }
        }
        public int __fk_PROD_base_download_id
        {
            get { return mfk_PROD_base_download_id; }
            set { mfk_PROD_base_download_id = value; }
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

        /// <summary>
        /// Inserts the link and returns true only if the insert ran without an exception; any
        /// failure, including in the lines after the insert, returns false.
        /// </summary>
        public bool _Create()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Product_Download", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                // _FillParams adds the key as an InputOutput parameter, which is how the new key
                // comes back from the procedure.
                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // Copies the new key into the object so that a later _Save takes the _Update path
                // instead of inserting a second row.
                this.__PROD_base_Product_Download_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Product_Download_id"].Value);
                // Renumbers positions now that the new row exists. Its bool result is not checked,
                // so _Create still returns true if the renumbering fails.
                _UpdatePosition(mfk_PROD_base_Product_id, mPROD_base_Product_Download_id);

                result = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                // The conn member is the one closed here, whichever connection it holds when this
                // block runs.
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }
            return result;
        }

        /// <summary>
        /// Builds its parameters inline rather than through _FillParams, so the key goes in as a
        /// plain input and nothing is read back after the update.
        /// </summary>
        public bool _Update()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Product_Download", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@PROD_base_Product_Download_id", SqlDbType.Int, mPROD_base_Product_Download_id);
                Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, mfk_PROD_base_Product_id);
                Utility.AddParam(cmd, "@fk_PROD_base_download_id", SqlDbType.Int, mfk_PROD_base_download_id);
                Utility.AddParam(cmd, "@hide", SqlDbType.Bit, mhide);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Created);

                cmd.ExecuteNonQuery();
                
                // Renumbers positions for the product held in the object, so
                // __fk_PROD_base_Product_id must be set, for example by _Read, before calling
                // this.
                _UpdatePosition(mfk_PROD_base_Product_id, mPROD_base_Product_Download_id);
                result = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }
            return result;
        }

        /// <summary>
        /// Loads one link by its key. It returns false when the key matches no row or when anything
        /// throws; in the second case fields read before the error keep their new values.
        /// </summary>
        public bool _Read(int product_specification_id)
        {
            bool result = false;
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Download", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_base_Product_Download_id", SqlDbType.Int, product_specification_id);
                    reader = cmd.ExecuteReader();
                    if (reader.HasRows)
                    {
                        // Only the first row is read, even if the procedure returns more.
                        reader.Read();
                        this._FillFields(reader);
                        result = true;
                    }
                    // Closed here and again in finally if still open, so the reader is released on
                    // both the normal and the exception path.
                    reader.Close();
                }
            }
            catch (Exception)
            {
                result = false;
            }
            finally
            {
                if (reader != null && !reader.IsClosed) reader.Close();
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }
            return result;
        }

        /// <summary>
        /// Returns the download rows for a product in one language. A failure is caught and yields
        /// an empty table, which looks the same as a product with no downloads.
        /// </summary>
        public DataTable _GetDownloadsByProductID(int product_id, int langID)
        {
            DataTable dt = new DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Get_Downloads_ByProductID", conn))
                {
                    Utility.AddParam(cmd, "@ProductID", SqlDbType.Int, product_id);
                    Utility.AddParam(cmd, "@LangID", SqlDbType.Int, langID);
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
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }
            return dt;
        }

        /// <summary>
        /// Deletes by the key alone, sending the key and the modifying contact; the product id is
        /// used only for the renumbering afterwards.
        /// </summary>
        public bool _Delete()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Product_Download", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@PROD_base_Product_Download_id", SqlDbType.Int, mPROD_base_Product_Download_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);

                cmd.ExecuteNonQuery();

                // Renumbers the remaining downloads of the product, using the product id already
                // held in the object.
                _UpdatePosition(mfk_PROD_base_Product_id, mPROD_base_Product_Download_id);
                result = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }
            return result;
        }

        /// <summary>
        /// Shared by _Create only; it adds the key as InputOutput plus the two foreign keys, the
        /// hide flag and the contact id.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            Utility.AddParam(cmd, "@PROD_base_Product_Download_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_base_Product_Download_id);
            Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, mfk_PROD_base_Product_id);
            Utility.AddParam(cmd, "@fk_PROD_base_download_id", SqlDbType.Int, mfk_PROD_base_download_id);
            Utility.AddParam(cmd, "@hide", SqlDbType.Bit, mhide);
            Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Created);
        }


        /// <summary>
        /// readCommon from the base class runs first, then the link's own columns are copied.
        /// Fields not read here, such as position and language, keep their current values.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            this.readCommon();

            mPROD_base_Product_Download_id = Utility.ToInt32(reader["PROD_base_Product_Download_id"]);

            mfk_PROD_base_Product_id = Utility.ToInt32(reader["fk_PROD_base_Product_id"]);
            mfk_PROD_base_download_id = Utility.ToInt32(reader["fk_PROD_base_download_id"]);
            mhide = Utility.ToBoolean(reader["hide"]);
        }

        public bool _Save()
        {
            // Example: a new object has key 0, so the first _Save inserts and sets the key, for
            // instance to 42; a second _Save then sees 42 > 0 and updates.
            if (mPROD_base_Product_Download_id > 0) return _Update();
            else return _Create();
        }

        /// <summary>
        /// Runs the stored procedure that reorders a product's downloads, passing the product and
        /// the download that changed. It does not close the connection itself; when called from
        /// _Create, _Update or _Delete, the caller's finally block closes whatever conn holds.
        /// </summary>
        public bool _UpdatePosition(int product_id, int changed_product_download_id)
        {
            bool result = false;
            // Getting the connection and building the command sit outside the try, so exceptions
            // there propagate to the caller instead of returning false.
            conn = DBManager.GetConnection();
            using (cmd = new SqlCommand("udsp_PROD_UpdatePosition_Download", conn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                Utility.AddParam(cmd, "@PROD_base_Product_id", SqlDbType.Int, product_id);
                Utility.AddParam(cmd, "@PROD_base_Product_Download_id", SqlDbType.Int, changed_product_download_id);

                try
                {
                    cmd.ExecuteNonQuery();
                    result = true;
                }
                catch
                {
                }
            }
            return result;
        }
    }
}
