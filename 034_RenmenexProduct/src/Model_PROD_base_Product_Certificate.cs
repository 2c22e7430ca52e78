/*
 * Maps one link between a product and a certificate code to stored-procedure calls, and keeps each
 * product's links numbered in a gapless position order. _Save picks _Create or _Update by whether
 * the link id is positive. Both of those, like _Delete, run a procedure and then call
 * _UpdatePosition, which renumbers the product's visible rows on a fresh connection. _Read fills
 * the object through _FillFields, and _GetCertificatesByProductID returns all links of a product
 * as a DataTable. Every method reuses the conn, cmd and reader members, so calls on one instance
 * must not overlap, and any database exception is swallowed and reported only as false or an empty
 * table.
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
	public class Model_PROD_base_Product_Certificate : ModelBase
	{
		#region Class Properties

        /// <summary>
        /// Zero until _Create sets it from the output parameter or _FillFields loads it; _Save
        /// treats any value above zero as an existing row.
        /// </summary>
        private Int32 mPROD_base_Product_Certificate_id;
        /// <summary>
        /// Decides which product's links _UpdatePosition renumbers after each write, so it must
        /// hold the right product before _Update or _Delete.
        /// </summary>
        private Int32 mfk_PROD_base_Product_id;
        private Int32 mfk_PROD_code_Certificate_id;

        private bool mactive = false;
        /// <summary>
        /// Requested place among the product's links; _UpdatePosition rewrites the stored
        /// positions, so this value can differ from the stored one until the row is read again.
        /// </summary>
        private Int32 mposition;
        

        public Int32 __PROD_base_Product_Certificate_id
        {
            get { return mPROD_base_Product_Certificate_id; }
            set { mPROD_base_Product_Certificate_id = value; }
        }

        public Int32 __fk_PROD_base_Product_id
        {
            get { return mfk_PROD_base_Product_id; }
            set { mfk_PROD_base_Product_id = value; }
        }

        public Int32 __fk_PROD_code_Certificate_id
        {
            get { return mfk_PROD_code_Certificate_id; }
            set { mfk_PROD_code_Certificate_id = value; }
        }


        public bool __active
        {
            get { return mactive; }
            set { mactive = value; }
        }

        public Int32 __position
        {
            get { return mposition; }
            set { mposition = value; }
        }

        /// <summary>
        /// Starts at the configured default language and is sent only by
        /// _GetCertificatesByProductID; _Create, _Update and _Read do not use it.
        /// </summary>
        private Int32 mfk_language_id = UtilCommon.GetSettingDefaultLanguage();

        public Int32 __fk_language_id
        {
            get { return mfk_language_id; }
            set { mfk_language_id = value; }
        }

        /// <summary>
        /// Filled only by _FillFields; _FillParams never sends it, so setting it does not change
        /// the database, and the same holds for __imageName.
        /// </summary>
        private String mcertificateName;

        public String __certificateName
        {
            get { return mcertificateName; }
            set { mcertificateName = value; }
        }

        private String mimageName;

        public String __imageName
        {
            get { return mimageName; }
            set { mimageName = value; }
        }

		#endregion

		#region Public Methods
        /// <summary>
        /// Inserts the link, copies the new id back from the InputOutput parameter, then renumbers.
        /// The connection is closed first because _UpdatePosition assigns a new one to the same
        /// conn member. The renumber's result is not checked, so true means only that the insert
        /// ran.
        /// </summary>
        public bool _Create()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Product_Certificate", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                this.__PROD_base_Product_Certificate_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Product_Certificate_id"].Value);

                conn.Close();
                _UpdatePosition(mfk_PROD_base_Product_id, this.__PROD_base_Product_Certificate_id);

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
        /// Sends the same parameters as _Create, including the current id, then renumbers with this
        /// id as changed_id so its requested position takes precedence.
        /// </summary>
        public bool _Update()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Product_Certificate", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                conn.Close();
                _UpdatePosition(mfk_PROD_base_Product_id,this.__PROD_base_Product_Certificate_id);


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
        /// Loads one link by id, using only the first row; false means no row or an exception, and
        /// fields assigned before an exception keep their new values.
        /// </summary>
        public bool _Read(int product_certificate_id)
        {
            bool bRet = false;
            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Certificate", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;

                    Utility.AddParam(cmd, "@PROD_base_Product_Certificate_id", SqlDbType.Int, product_certificate_id);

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
        /// Returns all links of a product in the language held in mfk_language_id; on any error the
        /// table comes back empty with no other sign of failure.
        /// </summary>
        public DataTable _GetCertificatesByProductID(int product_id)
        {
            DataTable dt = new DataTable();

            try
            {
                conn = DBManager.GetConnection();

                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Certificate_By_Product_ID", conn))
                {
                    Utility.AddParam(cmd, "@product_id", SqlDbType.Int, product_id);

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
                {
                    conn.Close();
                }
            }
            return dt;
        }
        /// <summary>
        /// Deletes by this object's id, then renumbers the links of mfk_PROD_base_Product_id, so
        /// that field must be loaded first, for example by _Read. If the row is gone or hidden
        /// afterward, it drops out of both passes and the rest close the gap: 1, 2, 3 with 2
        /// deleted become 1, 2.
        /// </summary>
        public bool _Delete()
        {
            bool bRet = false;

            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Product_Certificate", conn);

                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@PROD_base_Product_Certificate_id", SqlDbType.Int, this.mPROD_base_Product_Certificate_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, this.mfk_Contact_Id_Modified);


                cmd.ExecuteNonQuery();

                conn.Close();
                _UpdatePosition(mfk_PROD_base_Product_id,this.__PROD_base_Product_Certificate_id);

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
        /// One parameter list serves insert and update. The id is InputOutput, so _Create reads the
        /// generated id back while _Update sends the existing one; language, certificate name and
        /// image name are not sent.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            this.parameterizeCommonInfo();

            Utility.AddParam(cmd, "@PROD_base_Product_Certificate_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_base_Product_Certificate_id);


            Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, this.mfk_PROD_base_Product_id);

            Utility.AddParam(cmd, "@fk_PROD_code_Certificate_id", SqlDbType.Int, this.mfk_PROD_code_Certificate_id);

            Utility.AddParam(cmd, "@position", SqlDbType.Int, this.mposition);
            Utility.AddParam(cmd, "@active", SqlDbType.Bit, this.mactive);


        }

        /// <summary>
        /// The reader must already be on a row, and every listed column must be in the result, or
        /// the load stops with an exception.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            this.readCommon();

            this.mPROD_base_Product_Certificate_id = Utility.ToInt32(reader["PROD_base_Product_Certificate_id"]);
            this.mfk_PROD_base_Product_id = Utility.ToInt32(reader["fk_PROD_base_Product_id"]);
            this.mfk_PROD_code_Certificate_id = Utility.ToInt32(reader["fk_PROD_code_Certificate_id"]);

            this.mposition = Utility.ToInt32(reader["position"]);
            this.mactive = Utility.ToBoolean(reader["active"]);

            this.mcertificateName = Utility.ToString(reader["certificateName"]);
            this.mimageName = Utility.ToString(reader["imageName"]);
        }

        /// <summary>
        /// Zero, the default for a new object, or a negative id inserts; any positive id updates.
        /// </summary>
        public bool _Save()
        {
            if (this.mPROD_base_Product_Certificate_id > 0)
            {
                return _Update();
            }
            else
            {
                return _Create();
            }
        }

        /// <summary>
        /// Renumbers one product's visible (hide = 0) links to 1..n in two passes. Pass one numbers
        /// every row except changed_id by position, then oldest date_Modified, closing gaps. Pass
        /// two numbers all rows, including changed_id, by position, then newest date_Modified.
        /// Example: A, B, C at 1, 2, 3 and D saved at 2; pass one keeps 1, 2, 3; if D's
        /// date_Modified is later than B's, pass two gives A1, D2, B3, C4.
        /// </summary>
        public bool _UpdatePosition(int product_id,int changed_id)
        {
            bool bRet = false;

            string sql = @"
update 
PROD_base_Product_Certificate

set position = num
from PROD_base_Product_Certificate d1
inner join 
(
select 
PROD_base_Product_Certificate_id,
position,
row_number() over (order by position asc, date_Modified asc) as num

from PROD_base_Product_Certificate
where 
    hide = 0 and fk_PROD_base_Product_id=@fk_PROD_base_Product_id
    and PROD_base_Product_Certificate_id <> @changed_id
) as d2

on d1.PROD_base_Product_Certificate_id = d2.PROD_base_Product_Certificate_id

update 
PROD_base_Product_Certificate

set position = num
from PROD_base_Product_Certificate d1
inner join 
(
select 
PROD_base_Product_Certificate_id,
position,
row_number() over (order by position asc, date_Modified desc) as num

from PROD_base_Product_Certificate
where 
    hide = 0 and fk_PROD_base_Product_id=@fk_PROD_base_Product_id
) as d2

on d1.PROD_base_Product_Certificate_id = d2.PROD_base_Product_Certificate_id

";
            conn = DBManager.GetConnection();
            try
            {
                // No CommandType is set, so both UPDATE statements run as one text batch.
                cmd = new SqlCommand(sql, conn);
                Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, product_id);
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
	#endregion
	}
}
