/*
 * Loads, inserts, updates and deletes one downloadable file entry through stored procedures,
 * covering its type, language-setting, icon, size and link ids and a per-language name. Each of
 * the four data calls takes a connection from DBManager, keeps it and a new command in the
 * inherited fields, and closes the connection in a finally block. _FillParams binds all fields for
 * insert and update, and _Save chooses between them by whether the download id is positive. The
 * insert reads the new download and name ids back from InputOutput parameters.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Product
{
    public class Model_PROD_base_Download : ModelBase
    {
        private int mPROD_base_Download_id;
        private int mfk_PROD_code_Download_Type_id;
        private int mfk_PROD_code_DownloadLangSetting_id;
        private int mposition;
        private string micon;
        private string mfile;
        private int msize;
        private int mlink_obj_id;

        /// <summary>
        /// The name is kept per language under its own id, apart from the download id.
        /// </summary>
        private int mPROD_base_Download_Name_id;
        private int mfk_language_id;
        private string mName;

        public int __PROD_base_Download_id
        {
            get { return mPROD_base_Download_id; }
            set { mPROD_base_Download_id = value; }
        }

        public int __PROD_base_Download_Name_id
        {
            get { return mPROD_base_Download_Name_id; }
            set { mPROD_base_Download_Name_id = value; }
        }


        public string __file
        {
            get { return mfile; }
            set { mfile = value; }
        }

        public int __position
        {
            get { return mposition; }
            set { mposition = value; }
        }

        public int __fk_language_id
        {
            get { return mfk_language_id; }
            set { mfk_language_id = value; }
        }

        public int __fk_PROD_code_Download_Type_id
        {
            get { return mfk_PROD_code_Download_Type_id; }
            set { mfk_PROD_code_Download_Type_id = value; }
        }

        public int __fk_PROD_code_DownloadLangSetting_id
        {
            get { return mfk_PROD_code_DownloadLangSetting_id; }
            set { mfk_PROD_code_DownloadLangSetting_id = value; }
        }

        public string __icon
        {
            get { return micon; }
            set { micon = value; }
        }

        public int __size
        {
            get { return msize; }
            set { msize = value; }
        }

        public string __name
        {
            get { return mName; }
            set { mName = value; }
        }

        public int __link_obj_id
        {
            get { return mlink_obj_id; }
            set { mlink_obj_id = value; }
        }

        public bool _Create()
        {
            // Exceptions are swallowed, so false is the only failure signal and the ids stay as
            // they were.
            bool valid = false;
            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Download", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();
                // The insert procedure returns the new ids through InputOutput parameters; once a
                // positive download id is stored, _Save routes later calls to _Update.
                __PROD_base_Download_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Download_id"].Value);
                __PROD_base_Download_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Download_Name_id"].Value);
                valid = true;
            }
            catch
            {
            }
            finally
            {
                // Runs even when the insert throws, so the connection is closed on both paths.
                if (conn != null && conn.State != System.Data.ConnectionState.Closed)
                    conn.Close();
            }

            return valid;
        }

        /// <summary>
        /// Uses the same parameters as the insert, keyed by the current download id; returns false
        /// on any exception.
        /// </summary>
        public bool _Update()
        {
            bool valid = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Download", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();
                valid = true;
            }
            catch
            {
            }
            finally
            {
                if (conn != null && conn.State != System.Data.ConnectionState.Closed)
                    conn.Close();
            }
            return valid;
        }

        /// <summary>
        /// Reads the row for Download_id in the language held in mfk_language_id, so set
        /// __fk_language_id first; returns false when no row comes back or an exception is thrown.
        /// </summary>
        public bool _Read(int Download_id)
        {
            bool loaded = false;
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Download", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(this.cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);
                    Utility.AddParam(this.cmd, "@PROD_base_Download_id", SqlDbType.Int, Download_id);

                    reader = cmd.ExecuteReader();

                    // Only the first row is copied; extra rows are ignored.
                    if (reader.HasRows)
                    {
                        reader.Read();
                        _FillFields(reader);
                        loaded = true;
                    }

                    reader.Close();
                }

            }
            catch (Exception ex)
            {
                loaded = false;
            }
            finally
            {
                // Handles the path where an exception skipped the Close inside the using block.
                if (reader != null && !reader.IsClosed)
                    reader.Close();

                if (conn != null && conn.State != System.Data.ConnectionState.Closed)
                    conn.Close();
            }

            return loaded;
        }

        /// <summary>
        /// Deletes by the id already in mPROD_base_Download_id; on a fresh instance that is 0, and
        /// it is still sent to the procedure.
        /// </summary>
        public bool _Delete()
        {
            bool valid = false;
            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Download", conn);
                Utility.AddParam(this.cmd, "@PROD_base_Download_id", SqlDbType.Int, this.mPROD_base_Download_id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.ExecuteNonQuery();
                valid = true;
            }
            catch
            {
            }
            finally
            {
                if (conn != null && conn.State != System.Data.ConnectionState.Closed)
                    conn.Close();
            }

            return valid;
        }

        private void _FillParams(SqlCommand cmd)
        {
            // InputOutput lets the insert procedure hand back the generated id; on update it
            // carries the existing id.
            Utility.AddParam(this.cmd, "@PROD_base_Download_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_base_Download_id);
            Utility.AddParam(this.cmd, "@fk_PROD_code_Download_Type_id", SqlDbType.Int, this.mfk_PROD_code_Download_Type_id);
            Utility.AddParam(this.cmd, "@fk_PROD_code_DownloadLangSetting_id", SqlDbType.Int, this.mfk_PROD_code_DownloadLangSetting_id);
            Utility.AddParam(this.cmd, "@file", SqlDbType.NVarChar, 100, this.mfile);
            Utility.AddParam(this.cmd, "@icon", SqlDbType.NVarChar, 4, this.micon);
            Utility.AddParam(this.cmd, "@position", SqlDbType.Int, this.mposition);
            Utility.AddParam(this.cmd, "@size", SqlDbType.Int, this.msize);
            Utility.AddParam(this.cmd, "@link_obj_id", SqlDbType.Int, this.mlink_obj_id);
            // Contact
            Utility.AddParam(this.cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, this.mfk_Contact_Id_Modified);
            Utility.AddParam(this.cmd, "@fk_Contact_Id_Created", SqlDbType.Int, this.mfk_Contact_Id_Created);
            // fk_language_id
            Utility.AddParam(this.cmd, "@PROD_base_Download_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_base_Download_Name_id);
            Utility.AddParam(this.cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);
            Utility.AddParam(this.cmd, "@Name", SqlDbType.NVarChar, 100, this.mName);
            // The hide flag comes from the base class field mhide.
            Utility.AddParam(this.cmd, "@hide", SqlDbType.Bit, this.mhide);
        }

        /// <summary>
        /// Unlike the article model, this also reads fk_language_id from the row, replacing the
        /// language used for the query; the audit columns, size and hide are not read.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            mPROD_base_Download_id = Utility.ToInt32(reader["PROD_base_Download_id"]);
            mfk_PROD_code_Download_Type_id = Utility.ToInt32(reader["fk_PROD_code_Download_Type_id"]);
            mfk_PROD_code_DownloadLangSetting_id = Utility.ToInt32(reader["fk_PROD_code_DownloadLangSetting_id"]);
            mfile = Utility.ToString(reader["file"]);
            micon = Utility.ToString(reader["icon"]);
            mlink_obj_id = Utility.ToInt32(reader["link_obj_id"]);
            mposition = Utility.ToInt32(reader["position"]);
            // Language
            mfk_language_id = Utility.ToInt32(reader["fk_language_id"]);
            mName = Utility.ToString(reader["Name"]);
        }
        public bool _Save()
        {
            // A new instance has id 0 and goes to _Create; any positive id, for example 7, goes to
            // _Update, and a negative id also goes to _Create.
            if (this.mPROD_base_Download_id > 0)
                return this._Update();
            else
                return this._Create();
        }
    }
}
