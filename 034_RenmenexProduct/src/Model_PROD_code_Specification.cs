/*
 * Manages specification code rows and their language-specific names through stored procedures. The
 * object's language id must be set before any read or list, because _Read, _ReadAll and
 * _GetSpecificationByTypeID take it from the field rather than as an argument. _Create receives
 * two generated keys, one for the specification and one for its name. _Update and _Create share
 * _FillParams, and _Save picks between them by the specification key. Errors are swallowed into
 * false results or empty tables, and connections are closed in finally blocks.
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
    public class Model_PROD_code_Specification : ModelBase
    {
        /// <summary>
        /// Specification key; 0 marks an unsaved row, so _Save inserts.
        /// </summary>
        private int mPROD_code_Specification_id = 0;
        private bool mactive = false;
        private int mfk_PROD_code_Specification_Type_id = 0;
        /// <summary>
        /// Key of the language-specific name row. It is sent as InputOutput and is set on _Create,
        /// but _FillFields does not read it.
        /// </summary>
        private int mPROD_code_Specification_Name_id = 0;
        private int mfk_language_id = 0;
        private string mspecificationName;
        
        #region Properties

        public int __PROD_code_Specification_id
        {
            get { return mPROD_code_Specification_id; }
            set { mPROD_code_Specification_id = value; }
        }

        public int __PROD_code_Specification_Name_id
        {
            get { return mPROD_code_Specification_Name_id; }
            set { mPROD_code_Specification_Name_id = value; }
        }

        public string __specificationName
        {
            get { return mspecificationName; }
            set { mspecificationName = value; }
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
        public int __fk_PROD_code_Specification_Type_id
        {
            get { return mfk_PROD_code_Specification_Type_id; }
            set { mfk_PROD_code_Specification_Type_id = value; }
        }

        #endregion

        #region Public

        /// <summary>
        /// Inserts the specification and its name in one procedure call; true means no exception
        /// occurred.
        /// </summary>
        public bool _Create()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Specification", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // Both keys come back through InputOutput parameters. Having them on the object
                // lets _Save update instead of inserting again.
                __PROD_code_Specification_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Specification_id"].Value);
                __PROD_code_Specification_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Specification_Name_id"].Value);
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
        /// Sends the same parameter set as _Create, including both keys, so the procedure can
        /// update the specification and its name row together.
        /// </summary>
        public bool _Update()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Specification", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                result = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                // Unlike the other methods here, the command is disposed explicitly as well as the
                // connection being closed.
                if (cmd != null) cmd.Dispose();
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }
            return result;
        }

        /// <summary>
        /// Loads one specification in the language already held in __fk_language_id. It returns
        /// false when no row matches or anything throws.
        /// </summary>
        public bool _Read(int Specification_id)
        {
            bool result = false;
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Specification", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_code_Specification_id", SqlDbType.Int, Specification_id);
                    // The language comes from the field, not from a parameter, so setting
                    // __fk_language_id is a precondition for getting the intended name.
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
                    reader = cmd.ExecuteReader();
                    if (reader.HasRows)
                    {
                        reader.Read();
                        this._FillFields(reader);
                        result = true;
                    }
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
        /// Calls the same procedure as _Read but without a specification id, returning every row it
        /// gives for the current language, or an empty table on error.
        /// </summary>
        public DataTable _ReadAll()
        {
            DataTable dt = new DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Specification", conn))
                {
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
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
        /// Lists the specifications of one type in the current language; errors yield an empty
        /// table.
        /// </summary>
        public DataTable _GetSpecificationByTypeID(int type_id)
        {
            DataTable dt = new DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Specification_By_TypeID", conn))
                {
                    Utility.AddParam(cmd, "@type_id", SqlDbType.Int, type_id);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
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
        /// Deletes by specification key and modifying contact only; language and name values in the
        /// object play no part.
        /// </summary>
        public bool _Delete()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Specification", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@PROD_code_Specification_id", SqlDbType.Int, mPROD_code_Specification_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);

                cmd.ExecuteNonQuery();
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

        #endregion

        #region Private

        /// <summary>
        /// Builds the parameters shared by _Create and _Update after the base-class common step.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            this.parameterizeCommonInfo();

            Utility.AddParam(cmd, "@PROD_code_Specification_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_Specification_id);
            Utility.AddParam(cmd, "@fk_PROD_code_Specification_Type_id", SqlDbType.Int, mfk_PROD_code_Specification_Type_id);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, mactive);
            // Also InputOutput, so the insert can return the generated name key beside the
            // specification key.
            Utility.AddParam(cmd, "@PROD_code_Specification_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_Specification_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
            // Declared with length 100 for the name parameter.
            Utility.AddParam(cmd, "@specificationName", SqlDbType.NVarChar, 100, mspecificationName);
        }
        /// <summary>
        /// Reads the specification's own columns after the base class reads its common ones. The
        /// name key and language keep whatever values they already had.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            this.readCommon();

            mPROD_code_Specification_id = Utility.ToInt32(reader["PROD_code_Specification_id"]);
            mfk_PROD_code_Specification_Type_id = Utility.ToInt32(reader["fk_PROD_code_Specification_Type_id"]);
            mactive = Utility.ToBoolean(reader["active"]);
            mspecificationName = Utility.ToString(reader["specificationName"]);
        }
        #endregion

        public bool _Save()
        {
            // Example: a fresh object with key 0 is inserted; once _Create stores the returned
            // key, such as 7, the next _Save updates row 7.
            if (mPROD_code_Specification_id > 0) return _Update();
            else return _Create();
        }

        public bool _IsExist(int current_specification_type_id, int type_id, int lang_id, string name)
        {
            bool res = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Check_Exist_Specification", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@id", SqlDbType.Int, current_specification_type_id);
                Utility.AddParam(cmd, "@type_id", SqlDbType.Int, type_id);
                Utility.AddParam(cmd, "@lang_id", SqlDbType.Int, lang_id);
                Utility.AddParam(cmd, "@name", SqlDbType.NVarChar, name);

                object oRes = cmd.ExecuteScalar();
                // Any positive count means a duplicate. A null result, a DBNull result or any
                // exception ends up as false.
                if (Convert.ToInt32(oRes) > 0) res = true;
            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }

            return res;
        }
    }
}
