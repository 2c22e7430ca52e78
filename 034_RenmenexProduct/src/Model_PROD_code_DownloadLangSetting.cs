/*
 * Data-access model for a download language setting with an id, active flag, position and a
 * per-language name. _Read loads one row by id into the fields, and _ReadAll returns rows as a
 * DataTable. Both use the same select procedure on DBManager's per-thread connection and send the
 * current language id. _FillParams lays out the parameters for a write, and _FillFields copies a
 * row into the fields.
 */
using System.Web;
using System.Data.SqlClient;
using System.Data;
using System;
using System.Web.UI.WebControls;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;

/// <summary>
/// Summary description for Model_PROD_code_DownloadLangSetting
/// </summary>
/// 
namespace Renmenex.Product
{
    public class Model_PROD_code_DownloadLangSetting : ModelBase
    {
        // - Variables
        private int mPROD_code_DownloadLangSetting_id;
        private bool mactive;
        private int mposition;

        private int mPROD_code_DownloadLangSetting_Name_id;
        /// <summary>
        /// Sent with both selects, so set it first. A value of 0 is sent as 0, because AddParam
        /// maps only int.MinValue to NULL.
        /// </summary>
        private int mfk_language_id;
        private string mDownloadLangSetting_Name;


        #region Properties declaration
        public int __PROD_code_DownloadLangSetting_id
        {
            get { return mPROD_code_DownloadLangSetting_id; }
            set { mPROD_code_DownloadLangSetting_id = value; }
        }

        public int __PROD_code_DownloadLangSetting_Name_id
        {
            get { return mPROD_code_DownloadLangSetting_Name_id; }
            set { mPROD_code_DownloadLangSetting_Name_id = value; }
        }



        public string __DownloadLangSetting_Name
        {
            get { return mDownloadLangSetting_Name; }
            set { mDownloadLangSetting_Name = value; }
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
        #endregion

        #region Method _Read
        /// <summary>
        /// Returns true only when the procedure yields at least one row, and fills the fields from
        /// the first one. No row, or any exception, gives false. The reader and connection are
        /// closed in finally if they are still open.
        /// </summary>
        public bool _Read(int DownloadLangSetting_id)
        {
            bool ret = false;
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_DownloadLangSetting", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_code_DownloadLangSetting_id", SqlDbType.Int, DownloadLangSetting_id);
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


        #region Method _ReadAll
        /// <summary>
        /// Calls the same procedure as _Read but sends only the language id. Exceptions are caught,
        /// so the table may come back empty.
        /// </summary>
        public DataTable _ReadAll()
        {
            DataTable dt = new DataTable();

            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_DownloadLangSetting", conn))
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
                if (conn != null && conn.State != ConnectionState.Closed)
                    conn.Close();
            }

            return dt;
        }
        #endregion



        /// <summary>
        /// Both the setting id and the name id are InputOutput parameters, and an id of
        /// int.MinValue is sent as NULL.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            parameterizeCommonInfo();

            Utility.AddParam(cmd, "@PROD_code_DownloadLangSetting_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_DownloadLangSetting_id);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, mactive);


            Utility.AddParam(cmd, "@PROD_code_DownloadLangSetting_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_DownloadLangSetting_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
            Utility.AddParam(cmd, "@DownloadLangSetting_Name", SqlDbType.NVarChar, mDownloadLangSetting_Name);
            Utility.AddParam(cmd, "@position", SqlDbType.Int, mposition);
        }

        /// <summary>
        /// Reads id, active, position and name from the row. The name id and language id are not
        /// read, so they keep whatever they held before.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();

            mPROD_code_DownloadLangSetting_id = Utility.ToInt32(reader["PROD_code_DownloadLangSetting_id"]);
            mactive = Utility.ToBoolean(reader["active"]);
            mposition = Utility.ToInt32(reader["position"]);

            mDownloadLangSetting_Name = Utility.ToString(reader["DownloadLangSetting_Name"]);

        }
    }
}
