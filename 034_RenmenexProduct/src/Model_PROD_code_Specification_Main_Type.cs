/*
 * Saves and loads a specification main type together with its name in one language through stored
 * procedures. _Save calls _Update for a positive id and _Create otherwise. _FillParams supplies
 * one parameter list for both, with the type id and name id as InputOutput so _Create can read
 * both new ids back. _Delete removes nothing itself: it sets the inherited hide flag and saves
 * through _Update. Database errors are swallowed and surface only as a false result.
 */
using System;
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;

using System.Data.SqlClient;
using Renmenex.ContentUpdate;

namespace Renmenex.Product
{
	public class Model_PROD_code_Specification_Main_Type : ModelBase
	{
		#region Class Properties

        private Int32 mPROD_code_Specification_Main_Type_id;

        private bool mactive = false;

        /// <summary>
        /// Identifies the name row for mfk_language_id; it travels with the type id so one call
        /// writes both the type and its name.
        /// </summary>
        private Int32 mPROD_code_Specification_Main_Type_Name_id;
        /// <summary>
        /// Has no initializer, so it stays zero until a caller or _FillFields sets it; _Read and
        /// _FillParams both send it as it stands.
        /// </summary>
        private Int32 mfk_language_id;
        private String mspecificationMainTypeName;

        public Int32 __PROD_code_Specification_Main_Type_id
        {
            get { return mPROD_code_Specification_Main_Type_id; }
            set { mPROD_code_Specification_Main_Type_id = value; }
        }

        public Int32 __PROD_code_Specification_Main_Type_Name_id
        {
            get { return mPROD_code_Specification_Main_Type_Name_id; }
            set { mPROD_code_Specification_Main_Type_Name_id = value; }
        }

        public String __specificationMainTypeName
        {
            get { return mspecificationMainTypeName; }
            set { mspecificationMainTypeName = value; }
        }

        public bool __active
        {
            get { return mactive; }
            set { mactive = value; }
        }

        public Int32 __fk_language_id
        {
            get { return mfk_language_id; }
            set { mfk_language_id = value; }
        }

		#endregion

		#region Public Methods
        /// <summary>
        /// Inserts the type and its name, then copies both generated ids back from the InputOutput
        /// parameters; no position renumbering follows.
        /// </summary>
        public bool _Create()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Specification_Main_Type", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                this.__PROD_code_Specification_Main_Type_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Specification_Main_Type_id"].Value);

                this.__PROD_code_Specification_Main_Type_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Specification_Main_Type_Name_id"].Value);
                bRet = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                {
                    conn.Close();
                }
            }
            return bRet;
        }


        /// <summary>
        /// Sends the full list, including hide, so the same call edits the name and, once _Delete
        /// has set mhide, hides the type.
        /// </summary>
        public bool _Update()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Specification_Main_Type", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                bRet = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed)
                {
                    conn.Close();
                }
            }
            return bRet;
        }

        /// <summary>
        /// Loads the type with its name in the language held in __fk_language_id; the id, active flag,
        /// name, name id and language are copied from the result.
        /// </summary>
        public bool _Read(int Specification_Main_Type_id)
        {
            bool bRet = false;
            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Specification_Main_Type", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    Utility.AddParam(cmd, "@PROD_code_Specification_Main_Type_id", SqlDbType.Int, Specification_Main_Type_id);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);

                    reader = cmd.ExecuteReader();

                    if (reader.HasRows)
                    {
                        reader.Read();
                        _FillFields(reader);
                        bRet = true;
                    }

                    reader.Close();
                }
            }
            catch (Exception)
            {
                bRet = false;
            }
            finally
            {
                if (reader != null && !reader.IsClosed)
                {
                    reader.Close();
                }
                if (conn != null && conn.State != ConnectionState.Closed)
                {
                    conn.Close();
                }
            }

            return bRet;
        }

        

        /// <summary>
        /// Soft delete: it marks the object hidden and writes that through _Update, returning its
        /// result. Only an id of Int32.MinValue returns false without a call; an id of zero still
        /// reaches the update procedure.
        /// </summary>
        public bool _Delete()
        {
            bool ret = false;

            if (this.mPROD_code_Specification_Main_Type_id != Int32.MinValue)
            {
                this.mhide = true;

                ret = _Update();
            }
          
            return ret;
        }

        /// <summary>
        /// Does not call parameterizeCommonInfo; instead it passes the creating and modifying
        /// contact ids and the hide flag directly.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            Utility.AddParam(cmd, "@PROD_code_Specification_Main_Type_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_code_Specification_Main_Type_id);

            Utility.AddParam(cmd, "@active", SqlDbType.Bit, this.mactive);


            Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, this.mfk_Contact_Id_Modified);
            Utility.AddParam(cmd, "@fk_Contact_Id_Created", SqlDbType.Int, this.mfk_Contact_Id_Created);

            Utility.AddParam(cmd, "@PROD_code_Specification_Main_Type_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_code_Specification_Main_Type_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);
            // The name parameter is declared NVarChar, with 50 passed as its size.
            Utility.AddParam(cmd, "@specificationMainTypeName", SqlDbType.NVarChar,50, this.mspecificationMainTypeName);

            Utility.AddParam(cmd, "@hide", SqlDbType.Bit, this.mhide);

           
        }

        /// <summary>
        /// Also copies the language the row was read in; Convert.ToString turns a DBNull name into
        /// an empty string. Hide and the contact ids are not read back, so a later _Update sends
        /// the values the object already holds.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            this.mPROD_code_Specification_Main_Type_id = Utility.ToInt32(reader["PROD_code_Specification_Main_Type_id"]);
            this.mactive = Utility.ToBoolean(reader["active"]);
            this.mPROD_code_Specification_Main_Type_Name_id = Utility.ToInt32(reader["PROD_code_Specification_Main_Type_Name_id"]);
            this.mfk_language_id = Utility.ToInt32(reader["fk_language_id"]);
            this.mspecificationMainTypeName = Convert.ToString(reader["specificationMainTypeName"]);


        }

        /// <summary>
        /// The bool from _Update or _Create is discarded, so callers cannot tell whether the save
        /// worked.
        /// </summary>
        public void _Save()
        {
            if (this.mPROD_code_Specification_Main_Type_id > 0)
            {
                _Update();
            }
            else
            {
                _Create();
            }
        }

		#region "udsp methods"
		
		#endregion

		#endregion
	}
}
