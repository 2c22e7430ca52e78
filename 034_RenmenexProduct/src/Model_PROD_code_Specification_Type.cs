/*
 * Saves, loads, lists and deletes specification types with a name in one language, and keeps every
 * visible type numbered 1..n by position across the whole table. _Save chooses _Update or _Create
 * by whether the id is positive. Those two, and _Delete, run their procedure, close the connection
 * and then call _UpdatePosition, which opens another connection through the same conn member.
 * _Read fills the object through _FillFields, _ReadAll returns a DataTable for the language, and
 * _IsExist asks a procedure whether a name is already in use. Every method catches all exceptions
 * and reports them only as false or an empty table.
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
	public class Model_PROD_code_Specification_Type : ModelBase
	{
		#region Class Properties

        private Int32 mPROD_code_Specification_Type_id;

        private bool mactive = false;


        /// <summary>
        /// Starts at Int32.MinValue rather than zero and is sent unchanged by _FillParams, so a
        /// type saved without setting it passes that value to the procedure.
        /// </summary>
        private Int32 mfk_PROD_code_Specification_Main_Type_id = Int32.MinValue;

        /// <summary>
        /// Requested place; after each write _UpdatePosition rewrites the stored positions, and
        /// asking for a taken position pushes that row and the ones after it down by one.
        /// </summary>
        private Int32 mposition;

        /// <summary>
        /// Set by _Create through an InputOutput parameter; _FillFields never reads it, so after
        /// _Read it keeps whatever value the object already held.
        /// </summary>
        private Int32 mPROD_code_Specification_Type_Name_id;
        /// <summary>
        /// Zero unless set; _Read, _ReadAll and _FillParams all send it, and _FillFields never
        /// overwrites it.
        /// </summary>
        private Int32 mfk_language_id;
        private String mspecificationTypeName;

        public Int32 __PROD_code_Specification_Type_id
        {
            get { return mPROD_code_Specification_Type_id; }
            set { mPROD_code_Specification_Type_id = value; }
        }

        public Int32 __PROD_code_Specification_Type_Name_id
        {
            get { return mPROD_code_Specification_Type_Name_id; }
            set { mPROD_code_Specification_Type_Name_id = value; }
        }

        public String __specificationTypeName
        {
            get { return mspecificationTypeName; }
            set { mspecificationTypeName = value; }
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

        public Int32 __fk_PROD_code_Specification_Main_Type_id
        {
            get { return mfk_PROD_code_Specification_Main_Type_id; }
            set { mfk_PROD_code_Specification_Main_Type_id = value; }
        }

        public Int32 __position
        {
            get { return mposition; }
            set { mposition = value; }
        }
		#endregion

		#region Public Methods
        /// <summary>
        /// Inserts the type and its name, reads both generated ids back, then renumbers. The
        /// connection is closed first because _UpdatePosition assigns a new one to conn. Its false
        /// result is ignored, so true means only that the insert succeeded.
        /// </summary>
        public bool _Create()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Specification_Type", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                this.__PROD_code_Specification_Type_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Specification_Type_id"].Value);

                this.__PROD_code_Specification_Type_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_code_Specification_Type_Name_id"].Value);

                conn.Close();
                _UpdatePosition(this.__PROD_code_Specification_Type_id);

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
        /// Uses the same parameter list as _Create, then renumbers with this id as changed_id so
        /// its requested position takes precedence.
        /// </summary>
        public bool _Update()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Specification_Type", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                conn.Close();
                this._UpdatePosition(this.__PROD_code_Specification_Type_id);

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
        /// Loads one type in the language held in mfk_language_id; false means no row or an
        /// exception, and fields assigned before an exception keep their new values.
        /// </summary>
        public bool _Read(int Specification_Type_id)
        {
            bool bRet = false;
            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Specification_Type", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    Utility.AddParam(cmd, "@PROD_code_Specification_Type_id", SqlDbType.Int, Specification_Type_id);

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
        /// Calls the same select procedure as _Read but supplies only the language, and returns its
        /// rows as a DataTable; any error yields an empty table.
        /// </summary>
        public DataTable _ReadAll()
        {
            DataTable dt = new DataTable();

            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Specification_Type", conn))
                {

                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);


                    cmd.CommandType = CommandType.StoredProcedure;

                    // Fill opens a closed connection itself and restores that state afterward; the
                    // finally block still closes conn if it is open.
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
                {
                    conn.Close();
                }
            }
            return dt;
        }


        /// <summary>
        /// Deletes through the procedure, then renumbers with this id. If the row is gone or hidden
        /// afterward, it drops out of both passes and the remaining positions close the gap: 1, 2,
        /// 3 with 2 deleted become 1, 2.
        /// </summary>
        public bool _Delete()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Specification_Type", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@PROD_code_Specification_Type_id", SqlDbType.Int, this.mPROD_code_Specification_Type_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, this.mfk_Contact_Id_Modified);


                cmd.ExecuteNonQuery();

                conn.Close();
                _UpdatePosition(this.__PROD_code_Specification_Type_id);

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
        /// Both ids are InputOutput so that one list serves insert and update, and the name goes as
        /// NVarChar with 100 passed as its size.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            this.parameterizeCommonInfo();

            Utility.AddParam(cmd, "@PROD_code_Specification_Type_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_code_Specification_Type_id);

            Utility.AddParam(cmd, "@fk_PROD_code_Specification_Main_Type_id", SqlDbType.Int, this.mfk_PROD_code_Specification_Main_Type_id);

            Utility.AddParam(cmd, "@position", SqlDbType.Int, this.mposition);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, this.mactive);

            Utility.AddParam(cmd, "@PROD_code_Specification_Type_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_code_Specification_Type_Name_id);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);
            Utility.AddParam(cmd, "@specificationTypeName", SqlDbType.NVarChar, 100, this.mspecificationTypeName);
        }

        /// <summary>
        /// Name id and language are left untouched, so the object must already hold the right ones
        /// before a later _Update sends them.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            this.readCommon();


            this.mPROD_code_Specification_Type_id = Utility.ToInt32(reader["PROD_code_Specification_Type_id"]);

            this.mfk_PROD_code_Specification_Main_Type_id = Utility.ToInt32(reader["fk_PROD_code_Specification_Main_Type_id"]);

            this.mposition = Utility.ToInt32(reader["position"]);
            this.mactive = Utility.ToBoolean(reader["active"]);

            this.mspecificationTypeName = Utility.ToString(reader["specificationTypeName"]);
        }

        /// <summary>
        /// An id above zero updates; zero, the default, or a negative id inserts.
        /// </summary>
        public bool _Save()
        {
            if (this.mPROD_code_Specification_Type_id > 0)
            {
               return  _Update();
            }
            else
            {
               return  _Create();
            }
        }

        /// <summary>
        /// Renumbers all visible (hide = 0) types, with no filter by main type. Pass one numbers
        /// every row except changed_id by position, then oldest date_Modified, closing gaps. Pass
        /// two numbers all rows by position, then newest date_Modified, so on a tie the
        /// later-modified row comes first. Example: X, Y, Z at 1, 2, 3 and W changed to 1; if W's
        /// date_Modified is later than X's, this gives W1, X2, Y3, Z4.
        /// </summary>
        public bool _UpdatePosition(int changed_id)
        {
            bool bRet = false;

            string sql = @"
update 
PROD_code_Specification_Type

set position = num
from PROD_code_Specification_Type d1
inner join 
(
select 
PROD_code_Specification_Type_id,
position,
row_number() over (order by position asc, date_Modified asc) as num

from PROD_code_Specification_Type
where 
    hide = 0 
and PROD_code_Specification_Type_id <> @changed_id
) as d2

on d1.PROD_code_Specification_Type_id = d2.PROD_code_Specification_Type_id


update 
PROD_code_Specification_Type

set position = num
from PROD_code_Specification_Type d1
inner join 
(
select 
PROD_code_Specification_Type_id,
position,
row_number() over (order by position asc, date_Modified desc) as num

from PROD_code_Specification_Type
where 
    hide = 0 
) as d2

on d1.PROD_code_Specification_Type_id = d2.PROD_code_Specification_Type_id

";
            conn = DBManager.GetConnection();
            try
            {
                // No CommandType is set, so both UPDATE statements run as one text batch, and only
                // @changed_id is needed because the rows are not filtered.
                cmd = new SqlCommand(sql, conn);
                Utility.AddParam(cmd, "@changed_id", SqlDbType.Int, changed_id);

                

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
        /// Returns true only when the check procedure's scalar result converts to a number above
        /// zero. A null result converts to 0 and gives false; a DBNull result makes Convert.ToInt32
        /// throw, which is caught and also gives false.
        /// </summary>
        public bool _IsExist(int current_specification_type_id, int lang_id, string name)
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Check_Exist_Specification_Type", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@id", SqlDbType.Int, current_specification_type_id);

                Utility.AddParam(cmd, "@lang_id", SqlDbType.Int, lang_id);

                // The name goes without a size argument, unlike the NVarChar 100 used when saving.
                Utility.AddParam(cmd, "@name", SqlDbType.NVarChar, name);

                object result = cmd.ExecuteScalar();

                if (Convert.ToInt32(result) > 0)
                {
                    bRet = true;
                }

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

		#region "udsp methods"
		
		#endregion

		#endregion
	}
}
