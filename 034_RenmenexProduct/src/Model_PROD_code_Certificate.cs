/*
 * Stores certificate records with a name and image tied to a language id, and keeps their position
 * numbers a consecutive 1..n sequence across all visible certificates. _Save calls _Update when
 * the id is positive and _Create otherwise; both send fields through _FillParams and then call
 * _UpdatePosition with the certificate's id, as _Delete does, so a requested position is fitted
 * into the ordering after each change. Because _UpdatePosition assigns and closes the shared conn
 * field itself, the create, update and delete methods keep their own connection in a local
 * variable and close that one. Exceptions are caught and reported as false or an empty table.
 */
using Microsoft.ApplicationBlocks.Data;
using System;
using System.Web;
using System.Data.SqlClient;

namespace Renmenex.Product
{
    /// <summary>
    /// __fk_language_id must be set before _Read or _ReadAll, which pass the field rather than
    /// taking a language argument.
    /// </summary>
    public class Model_PROD_code_Certificate : ModelBase
    {
       private int mPROD_code_Certificate_id;

        public int __PROD_code_Certificate_id
        {
            get { return mPROD_code_Certificate_id; }
            set { mPROD_code_Certificate_id = value; }
        }
       private int mPROD_code_Certificate_Name_id;

        public int __PROD_code_Certificate_Name_id
        {
            get { return mPROD_code_Certificate_Name_id; }
            set { mPROD_code_Certificate_Name_id = value; }
        }
        private string mcertificateName;

        public string __certificateName
        {
            get { return mcertificateName; }
            set { mcertificateName = value; }
        }

        /// <summary>
        /// Sent on save and loaded by _Read; the class only passes this string through to the
        /// procedures.
        /// </summary>
        private string mimageName;

        public string __imageName
        {
            get { return mimageName; }
            set { mimageName = value; }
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

        /// <summary>
        /// Sent on insert and update as the requested slot; _UpdatePosition then renumbers every
        /// visible certificate, and this field is not refreshed afterwards, so it can differ from
        /// the stored value.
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
            // _UpdatePosition assigns conn again from DBManager.GetConnection and closes it, so
            // this local keeps the connection opened here for the finally block to close.
            SqlConnection createConn = conn;
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Certificate", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // Both ids come back through the InputOutput parameters that _FillParams added;
                // they must be read before _UpdatePosition replaces the shared cmd field.
                __PROD_code_Certificate_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Certificate_id"].Value);
                __PROD_code_Certificate_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Certificate_Name_id"].Value);

                // Runs after the insert so the new row, at its requested position, is fitted into
                // the ordering.
                _UpdatePosition(__PROD_code_Certificate_id);
   
                status = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                if (createConn != null && createConn.State != System.Data.ConnectionState.Closed) createConn.Close();
            }

            return status;
        }
        //===================================================
        public bool _Update()
        {
            bool status = false;
            conn = DBManager.GetConnection();
            // Kept locally for the same reason as in _Create: _UpdatePosition reassigns and closes
            // the conn field.
            SqlConnection updateConn = conn;
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Certificate", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // Example: certificates A, B, C at 1, 2, 3; setting C to 1 and saving makes the
                // first pass number A and B as 1 and 2, then the second pass orders A and C (both
                // 1) by date_Modified descending, giving C 1, A 2, B 3 when C's date is later.
                _UpdatePosition(__PROD_code_Certificate_id);

                status = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                if (updateConn != null && updateConn.State != System.Data.ConnectionState.Closed) updateConn.Close();
            }

            return status;
        }
        //===================================================
        public bool _Read( int Certificate_id)
        {
            bool status = false;
            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Certificate", conn))
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_code_Certificate_id", System.Data.SqlDbType.Int, Certificate_id);
                    // The language field decides which name row the procedure returns.
                    Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
                    reader = cmd.ExecuteReader();

                    // An unknown id leaves all fields as they were and returns false; only the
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
        public System.Data.DataTable _ReadAll()
        {
            // Calls the same procedure as _Read but without the id parameter, so only the language
            // id is passed.
            System.Data.DataTable dt = new System.Data.DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Certificate", conn))
                {

                    Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;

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
        //===================================================
        public bool _Delete()
        {
            bool status = false;
            conn = DBManager.GetConnection();
            SqlConnection deleteConn = conn;
            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Certificate", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                // The delete is keyed by the id field, so _Read or the id setter must have run
                // first.
                Utility.AddParam(cmd, "@PROD_code_Certificate_id", System.Data.SqlDbType.Int, mPROD_code_Certificate_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", System.Data.SqlDbType.Int, mfk_Contact_Id_Modified);
                // The deleted id is then passed to _UpdatePosition, which leaves it out of the
                // first numbering pass; the second pass includes it only if its hide is still 0.
                cmd.ExecuteNonQuery();

                //update position
                _UpdatePosition(__PROD_code_Certificate_id);
                status = true;

            }
            catch (Exception)
            {
            }
            finally
            {
                if (deleteConn != null && deleteConn.State != System.Data.ConnectionState.Closed) deleteConn.Close();
            }

            return status;
        }
        //===================================================
        private void _FillParams(SqlCommand cmd)
        {
            parameterizeCommonInfo();

            // InputOutput: the current id goes in (0 for a new row) and the procedure's value
            // comes back for _Create to read.
            Utility.AddParam(cmd, "@PROD_code_Certificate_id", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, mPROD_code_Certificate_id);
            Utility.AddParam(cmd, "@active", System.Data.SqlDbType.Bit, mactive);

            Utility.AddParam(cmd, "@PROD_code_Certificate_Name_id", System.Data.SqlDbType.Int, System.Data.ParameterDirection.InputOutput, mPROD_code_Certificate_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", System.Data.SqlDbType.Int, mfk_language_id);

            Utility.AddParam(cmd, "@imageName", System.Data.SqlDbType.NVarChar, mimageName);
            Utility.AddParam(cmd, "@certificateName", System.Data.SqlDbType.NVarChar, mcertificateName);
            // The requested position goes to the procedure as is; _UpdatePosition turns it into a
            // rank afterwards.
            Utility.AddParam(cmd, "@position", System.Data.SqlDbType.Int, mposition);

        }
        //===================================================
        private void _FillFields(SqlDataReader reader)
        {
            readCommon();
            // The name id and the language are not read back, so after _Read they keep whatever
            // values the caller set.
            mPROD_code_Certificate_id = Utility.ToInt32(reader["PROD_code_Certificate_id"]);
            mactive = Utility.ToBoolean(reader["active"]);

            mposition = Utility.ToInt32(reader["position"]);
            mcertificateName = Utility.ToString(reader["certificateName"]);
            mimageName = Utility.ToString(reader["imageName"]);

        }
        //===================================================
        //save
        public bool _Save()
        {
            //if it is a existing record, update it, else create it
            if (mPROD_code_Certificate_id > 0)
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
        /// Check if the new added certificate is existed in the database
        /// </summary>
        /// <param name="current_certificate_id"></param>
        /// <param name="lang_id"></param>
        /// <param name="name"></param>
        /// <returns></returns>
        public bool _IsExist(int current_certificate_id,  int lang_id, string name)
        {
            bool status = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Check_Exist_Certificate", conn);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                // @id carries the caller's current certificate id; unlike the category check, no
                // parent id is sent, so names are compared by language only as far as these
                // parameters show.
                Utility.AddParam(cmd, "@id", System.Data.SqlDbType.Int, current_certificate_id);
                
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
            finally
            {
                if (conn != null && conn.State != System.Data.ConnectionState.Closed) conn.Close();
            }

            return status;
        }

        /// <summary>
        /// Update position
        /// </summary>
        /// <param name="changed_id"></param>
        /// <returns></returns>
        public bool _UpdatePosition(int changed_id)
        {
            bool status = false;

            // Two passes over every visible certificate, not one group. The first numbers all
            // except @changed_id as 1..n-1 by position and older date_Modified first, closing
            // gaps. The second numbers all visible rows 1..n by position with newer date_Modified
            // first, so the changed row, still holding its requested number, ties with the row now
            // at that number and goes ahead of it when its date is later.
            string sql_update = @"
update 
PROD_code_Certificate

set position = num
from PROD_code_Certificate d1
inner join 
(
select 
PROD_code_Certificate_id,
position,
row_number() over (order by position asc, date_Modified asc) as num

from PROD_code_Certificate
where 
    hide = 0 
    and PROD_code_Certificate_id <> @changed_id
) as d2

on d1.PROD_code_Certificate_id = d2.PROD_code_Certificate_id


update 
PROD_code_Certificate

set position = num
from PROD_code_Certificate d1
inner join 
(
select 
PROD_code_Certificate_id,
position,
row_number() over (order by position asc, date_Modified desc) as num

from PROD_code_Certificate
where 
    hide = 0 
) as d2

on d1.PROD_code_Certificate_id = d2.PROD_code_Certificate_id

";

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand(sql_update, conn);
                // Only the changed id is passed as a parameter; the SQL text is constant.
                Utility.AddParam(cmd, "@changed_id", System.Data.SqlDbType.Int, changed_id);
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
    }
}
