/*
 * Maps one download-type code, with its name in one language, onto fields, and stores, reads and
 * deletes it through stored procedures. _Save chooses _Create or _Update by whether the key is
 * above zero. Both build their parameters with _FillParams, and _Create reads back two generated
 * keys, one for the type and one for its name row. _Read and _ReadAll send __fk_language_id, so it
 * must be set first. _IsExist turns the scalar a procedure returns for an id, a language and a
 * name into a bool. Each method gets its connection from DBManager.GetConnection, closes it in
 * finally, and returns false or a table rather than throwing.
 */
using System;
using System.Data;
using System.Data.SqlClient;


namespace Renmenex.Product
{
    public class Model_PROD_code_Download_Type : ModelBase
    {
        #region - properties -
        /// <summary>
        /// Type key; zero or less routes _Save to _Create.
        /// </summary>
        private int mPROD_code_Download_Type_id;
        private bool mactive;
        /// <summary>
        /// Key of the language-specific name row; it is sent as InputOutput so the insert can
        /// return it alongside the type key.
        /// </summary>
        private int mPROD_code_Download_Type_Name_id;
        private int mfk_language_id;
        private string mdownloadTypeName;
        public int __PROD_code_Download_Type_id
        {
            get
            {
                return mPROD_code_Download_Type_id;
            }
            set
            {
                mPROD_code_Download_Type_id = value;
            }
        }
        public int __PROD_code_Download_Type_Name_id
        {
            get
            {
                return mPROD_code_Download_Type_Name_id;
            }
            set
            {
                mPROD_code_Download_Type_Name_id = value;
            }
        }
        public string __downloadTypeName
        {
            get
            {
                return mdownloadTypeName;
            }
            set
            {
                mdownloadTypeName = value;
            }
        }
        public bool __active
        {
            get
            {
                return mactive;
            }
            set
            {
                mactive = value;
            }
        }
        public int __fk_language_id
        {
            get
            {
                return mfk_language_id;
            }
            set
            {
                mfk_language_id = value;
            }
        }

        #endregion

        /// <summary>
        ///     insert a new item
        /// </summary>
        /// <returns></returns>
        public bool _Create()
        {
            bool result = false;

            // No other method replaces conn during this call, so the field itself can be closed in
            // finally.
            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Download_Type", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                _FillParams(cmd);
                cmd.ExecuteNonQuery();


                //get autoset value
                __PROD_code_Download_Type_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Download_Type_id"].Value);
                // The name key comes back the same way as the type key; output values are read
                // only after ExecuteNonQuery, once the procedure has set them.
                __PROD_code_Download_Type_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Download_Type_Name_id"].Value);


                // Reached only when no step threw; an exception lands in the empty catch and
                // leaves false.
                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }

            return result;
        }
        /// <summary>
        ///     update an item
        /// </summary>
        /// <returns></returns>
        public bool _Update()
        {
            bool result = false;

            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Download_Type", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                // The keys are sent as InputOutput here too, but nothing is read back after the
                // update, so the fields keep their values.
                _FillParams(cmd);
                cmd.ExecuteNonQuery();


                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }

            return result;
        }
        /// <summary>
        ///     Load an item
        /// </summary>
        /// <param name="download_type_id"></param>
        /// <returns></returns>
        public bool _Read(int download_type_id)
        {
            bool result = false;

            try
            {
                //creates new db connection
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Download_Type", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // The key comes from the argument; _FillFields then overwrites
                    // mPROD_code_Download_Type_id with the key in the returned row.
                    Utility.AddParam(cmd, "@PROD_code_Download_Type_id", SqlDbType.Int, download_type_id);
                    // If __fk_language_id was never set, 0 is sent.
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);


                    reader = cmd.ExecuteReader();
                    // Only the first row is used; with none, the fields are left untouched and
                    // false is returned.
                    if (reader.HasRows)
                    {
                        reader.Read();
                        _FillFields(reader);
                        result = true;
                    }
                    reader.Close();
                }

            }
            catch (Exception ex)
            {
                result = false;
            }
            finally
            {
                // This covers an exception after ExecuteReader; the IsClosed check skips a reader
                // that is already closed, including one left in the shared field by an earlier
                // call.
                if (reader != null && !reader.IsClosed) reader.Close();
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }


            return result;
        }

        /// <summary>
        ///     load all the available items to a datatable
        /// </summary>
        /// <returns></returns>
        public DataTable _ReadAll()
        {
            // Created before the try, so a failed call still returns a table rather than null.
            DataTable table = new DataTable();

            try
            {
                //creates new db connection
                conn = DBManager.GetConnection();
                // This is the same procedure as _Read, called without the id parameter, so only
                // the language is sent from this side.
                using (cmd = new SqlCommand("udsp_PROD_Select_Download_Type", conn))
                {
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
                    cmd.CommandType = CommandType.StoredProcedure;
                    // Fill opens a closed connection and closes it afterwards, but leaves an open
                    // one open; the finally closes it in that case.
                    SqlDataAdapter sqlda = new SqlDataAdapter(cmd);
                    sqlda.Fill(table);

                }

            }
            catch (Exception ex)
            {
            }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }


            return table;
        }



        /// <summary>
        /// Delete an item
        /// </summary>
        /// <returns></returns>
        public bool _Delete()
        {
            bool result = false;

            conn = DBManager.GetConnection();

            try
            {

                cmd = new SqlCommand("udsp_PROD_Delete_Download_Type", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@PROD_code_Download_Type_id", SqlDbType.Int, mPROD_code_Download_Type_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);


                cmd.ExecuteNonQuery();
                // Set only when the delete procedure ran without throwing.
                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }

            return result;
        }




        #region - private functions -

        private void _FillParams(SqlCommand cmd)
        {
            parameterizeCommonInfo();



            // InputOutput so the insert procedure can return the generated key into this parameter
            // for _Create.
            Utility.AddParam(cmd, "@PROD_code_Download_Type_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_Download_Type_id);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, mactive);
            // The name key travels the same way, so an update also names which name row it
            // targets.
            Utility.AddParam(cmd, "@PROD_code_Download_Type_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_Download_Type_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
            // 50 is passed to Utility.AddParam as the length for this NVarChar value.
            Utility.AddParam(cmd, "@downloadTypeName", SqlDbType.NVarChar, 50, mdownloadTypeName);


        }
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();


            // Only the key, the active flag and the name are taken from the row; the other fields
            // keep what they held before _Read.
            mPROD_code_Download_Type_id = Utility.ToInt32(reader["PROD_code_Download_Type_id"]);
            mactive = Utility.ToBoolean(reader["active"]);
            mdownloadTypeName = Utility.ToString(reader["downloadTypeName"]);


        }
        #endregion

        public bool _Save()
        {
            // Key 0 on a new object leads to _Create; once _Create has stored the returned key,
            // the next _Save updates instead.
            if (mPROD_code_Download_Type_id > 0)
            {
                return _Update();
            }
            else
            {
                return _Create();
            }
        }


        /// <summary>
        /// Returns true only when the procedure's scalar converts to a number above zero; errors
        /// and empty results give false.
        /// </summary>
        public bool _IsExist(int current_download_type_id, int lang_id, string name)
        {
            bool result = false;

            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Check_Exist_Download_Type", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                // The current key is sent together with the language and name.
                Utility.AddParam(cmd, "@id", SqlDbType.Int, current_download_type_id);
                Utility.AddParam(cmd, "@lang_id", SqlDbType.Int, lang_id);
                Utility.AddParam(cmd, "@name", SqlDbType.NVarChar, name);



                // ExecuteScalar returns the first column of the first row, or null when there are
                // no rows.
                object x = cmd.ExecuteScalar();
                // Convert.ToInt32(null) gives 0, so no rows means false; a DBNull value makes the
                // conversion throw, and the catch leaves false; a scalar of 1 or more gives true.
                if (Convert.ToInt32(x) > 0)
                {
                    result = true;
                }

            }
            catch (Exception ex) { }
            finally
            {
                // Closes the connection whether the check succeeded or threw.
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
            }

            return result;
        }
    }
}
