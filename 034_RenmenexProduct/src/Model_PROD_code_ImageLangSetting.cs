/*
 * Maps one image-language setting code, with its name in one language and a position, onto fields,
 * and stores, reads and deletes it through stored procedures. _Save picks _Create or _Update by
 * whether the key is above zero, and both build parameters with _FillParams. Every write, delete
 * included, then calls _UpdatePosition, which renumbers all rows in the table with hide = 0, since
 * no parent key narrows the ordering. _UpdatePosition puts its own connection on the shared conn
 * field and restores the caller's afterwards, so each caller's finally closes the connection that
 * caller opened. Reads send __fk_language_id, so set it first.
 */
using System;
using System.Data;
using System.Linq;
using System.Data.SqlClient;

namespace Renmenex.Product
{
    public class Model_PROD_code_ImageLangSetting : ModelBase
    {
        #region - properties -
        /// <summary>
        /// Setting key; zero or less routes _Save to _Create.
        /// </summary>
        private int mPROD_code_ImageLangSetting_id;
        private bool mactive;
        /// <summary>
        /// Key of the language-specific name row, returned by the insert through an InputOutput
        /// parameter.
        /// </summary>
        private int mPROD_code_ImageLangSetting_Name_id;
        private int mfk_language_id;
        private string mImageLangSetting_Name;
        /// <summary>
        /// The requested place among all visible settings; once _UpdatePosition has run, the stored
        /// value is the row's 1-based rank.
        /// </summary>
        private int mposition;
        public int __PROD_code_ImageLangSetting_id
        {
            get
            {
                return mPROD_code_ImageLangSetting_id;
            }
            set
            {
                mPROD_code_ImageLangSetting_id = value;
            }
        }
        public int __PROD_code_ImageLangSetting_Name_id
        {
            get
            {
                return mPROD_code_ImageLangSetting_Name_id;
            }
            set
            {
                mPROD_code_ImageLangSetting_Name_id = value;
            }
        }
        public string __ImageLangSetting_Name
        {
            get
            {
                return mImageLangSetting_Name;
            }
            set
            {
                mImageLangSetting_Name = value;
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
        public int __position
        {
            get
            {
                return mposition;
            }
            set
            {
                mposition = value;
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

            // _UpdatePosition restores this reference before returning, so the finally here still
            // closes this connection.
            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_ImageLangSetting", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                _FillParams(cmd);
                cmd.ExecuteNonQuery();



                // Both keys are written by the insert procedure into InputOutput parameters and
                // are read only after it has run.
                __PROD_code_ImageLangSetting_id = Utility.ToInt32(cmd.Parameters["@PROD_code_ImageLangSetting_id"].Value);
                __PROD_code_ImageLangSetting_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_code_ImageLangSetting_Name_id"].Value);
                // The new row is passed as the changed row, so the existing rows are compacted
                // first and the new one is then placed at its requested position.
                _UpdatePosition(__PROD_code_ImageLangSetting_id);

                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                // The connection from _UpdatePosition is already closed, and the restored field
                // points back to the one opened here.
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
                cmd = new SqlCommand("udsp_PROD_Update_ImageLangSetting", conn);
                cmd.CommandType = CommandType.StoredProcedure;
                _FillParams(cmd);
                cmd.ExecuteNonQuery();
                // The bool from _UpdatePosition is not used; result depends only on the update
                // procedure.
                _UpdatePosition(__PROD_code_ImageLangSetting_id);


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
        /// <param name="ImageLangSetting_id"></param>
        /// <returns></returns>
        public bool _Read(int ImageLangSetting_id)
        {
            bool result = false;

            try
            {
                //creates new db connection
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_ImageLangSetting", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    // The key comes from the argument; _FillFields then overwrites
                    // mPROD_code_ImageLangSetting_id with the key in the returned row.
                    Utility.AddParam(cmd, "@PROD_code_ImageLangSetting_id", SqlDbType.Int, ImageLangSetting_id);
                    // If __fk_language_id was never set, 0 is sent.
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);



                    reader = cmd.ExecuteReader();
                    // Only the first row is read; with no rows the fields stay as they were and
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
                // This closes a reader left open by an exception after ExecuteReader, then the
                // connection opened in the try.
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
            // Returned even on failure, possibly without rows.
            DataTable table = new DataTable();

            try
            {
                //creates new db connection
                conn = DBManager.GetConnection();
                // This is the same procedure as _Read, sent without the id parameter.
                using (cmd = new SqlCommand("udsp_PROD_Select_ImageLangSetting", conn))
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

                cmd = new SqlCommand("udsp_PROD_Delete_ImageLangSetting", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                // The stored key is used, so the object must be read or saved first; the same key
                // is then passed to _UpdatePosition.
                Utility.AddParam(cmd, "@PROD_code_ImageLangSetting_id", SqlDbType.Int, mPROD_code_ImageLangSetting_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);


                cmd.ExecuteNonQuery();
                // The first pass leaves the deleted key out and renumbers the remaining visible
                // rows from 1, closing the gap.
                _UpdatePosition(__PROD_code_ImageLangSetting_id);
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



            // InputOutput lets the insert return the generated key here and the update receive the
            // existing one.
            Utility.AddParam(cmd, "@PROD_code_ImageLangSetting_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_ImageLangSetting_id);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, mactive);
            Utility.AddParam(cmd, "@PROD_code_ImageLangSetting_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_code_ImageLangSetting_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
            // No length argument is passed for this NVarChar value.
            Utility.AddParam(cmd, "@ImageLangSetting_Name", SqlDbType.NVarChar, mImageLangSetting_Name);
            // The caller's requested position; the stored result is set afterwards by
            // _UpdatePosition.
            Utility.AddParam(cmd, "@position", SqlDbType.Int, mposition);


        }
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();


            // Only the key, the active flag, the position and the name come from the row; both
            // language fields keep their earlier values.
            mPROD_code_ImageLangSetting_id = Utility.ToInt32(reader["PROD_code_ImageLangSetting_id"]);
            mactive = Utility.ToBoolean(reader["active"]);
            mposition = Utility.ToInt32(reader["position"]);
            mImageLangSetting_Name = Utility.ToString(reader["ImageLangSetting_Name"]);


        }
        #endregion

        public bool _Save()
        {
            // A new object with key 0 is inserted, and the key returned by the insert makes the
            // next _Save an update.
            if (mPROD_code_ImageLangSetting_id > 0)
            {
                return _Update();
            }
            else
            {
                return _Create();
            }
        }

        /// <summary>
        /// Renumbers every row with hide = 0 in two passes sent as one batch. The first pass skips
        /// changed_id and ranks the rest by position, with older date_Modified first on ties. The
        /// second pass ranks all rows again, and ties on position go to the later date_Modified.
        /// Example: rows at 1, 2, 3, and row X saved at 1: pass one keeps 1, 2, 3; pass two puts X
        /// at 1 when X has the later date_Modified, then the others at 2, 3, 4.
        /// </summary>
        public bool _UpdatePosition(int changed_id)
        {
            bool result = false;
            // Neither statement filters by language or parent, so one save reorders the whole
            // table; a row saved at position 0 sorts ahead of all rows at 1 or above and becomes
            // number 1.
            string query = @"
update 
PROD_code_ImageLangSetting

set position = num
from PROD_code_ImageLangSetting d1
inner join 
(
select 
PROD_code_ImageLangSetting_id,
position,
row_number() over (order by position asc, date_Modified asc) as num

from PROD_code_ImageLangSetting
where 
    hide = 0 
    and PROD_code_ImageLangSetting_id <> @changed_id
) as d2

on d1.PROD_code_ImageLangSetting_id = d2.PROD_code_ImageLangSetting_id


update 
PROD_code_ImageLangSetting

set position = num
from PROD_code_ImageLangSetting d1
inner join 
(
select 
PROD_code_ImageLangSetting_id,
position,
row_number() over (order by position asc, date_Modified desc) as num

from PROD_code_ImageLangSetting
where 
    hide = 0 
) as d2

on d1.PROD_code_ImageLangSetting_id = d2.PROD_code_ImageLangSetting_id

";
            // Keeps the connection the calling write method opened, because the next line replaces
            // the shared field.
            var callerConn = conn;
            // A second connection is used while the caller's connection is still open.
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand(query, conn);
                Utility.AddParam(cmd, "@changed_id", SqlDbType.Int, changed_id);


                cmd.ExecuteNonQuery();

                result = true;

            }
            catch (Exception ex) { }
            finally
            {
                if (conn != null && conn.State != ConnectionState.Closed) conn.Close();
                // Putting the caller's connection back lets _Create, _Update and _Delete close
                // their own connection in their finally blocks.
                conn = callerConn;
            }

            return result;
        }
    }
}
