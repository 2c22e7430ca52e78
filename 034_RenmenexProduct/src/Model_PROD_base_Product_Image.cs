/*
 * Keeps product image rows in SQL Server: name, description, display position, language and an
 * image language setting per image. Stored procedures handle insert, update, select, delete,
 * listing and duplicate-name checks. _UpdatePosition renumbers positions with inline SQL after
 * each change. _Save chooses insert or update from the key, and _Read or its language overload
 * fills the fields through _FillFields. The connection, command and reader members come from
 * ModelBase and are closed in finally blocks. Failures are swallowed and surface only as false or
 * an empty table.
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
    public class Model_PROD_base_Product_Image : ModelBase
    {
        /// <summary>
        /// Image key; a value of 0 or below marks an unsaved image, which makes _Save call _Create.
        /// </summary>
        private int mPROD_base_Product_Image_id = 0;
        private int mfk_PROD_base_Product_id = 0;
        private int mfk_PROD_code_ImageLangSetting_id = 0;
        /// <summary>
        /// Display order within the product, written by _FillParams and rewritten in the database
        /// by _UpdatePosition.
        /// </summary>
        private int mposition = 0;
        private bool mactive = false;
        private string mImageName;
        private string mDescription;
        private int mfk_language_id = 0;
        
        public int __PROD_base_Product_Image_id
        {
            get { return mPROD_base_Product_Image_id; }
            set { mPROD_base_Product_Image_id = value; }
        }
        public int __fk_PROD_base_Product_id
        {
            get { return mfk_PROD_base_Product_id; }
            set { mfk_PROD_base_Product_id = value; }
        }
        public int __fk_PROD_code_ImageLangSetting_id
        {
            get { return mfk_PROD_code_ImageLangSetting_id; }
            set { mfk_PROD_code_ImageLangSetting_id = value; }
        }
        public string __ImageName
        {
            get { return mImageName; }
            set { mImageName = value; }
        }
        public string __Description
        {
            get { return mDescription; }
            set { mDescription = value; }
        }
        public bool __active
        {
            get { return mactive; }
            set { mactive = value; }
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


        /// <summary>
        /// Inserts the image and returns true when the insert and the position step complete
        /// without an exception.
        /// </summary>
        public bool _Create()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Insert_Product_Image", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                // Reads the new key back from the InputOutput parameter so that later _Save calls
                // update this row.
                __PROD_base_Product_Image_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Product_Image_id"].Value);
                // Passes the new image as the changed one, so its requested position is slotted in
                // among the others.
                this._UpdatePosition(mfk_PROD_base_Product_id, __PROD_base_Product_Image_id);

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
        /// Reuses _FillParams, so the key also goes as InputOutput here, but its returned value is
        /// not read.
        /// </summary>
        public bool _Update()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Update_Product_Image", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();

                this._UpdatePosition(mfk_PROD_base_Product_id, __PROD_base_Product_Image_id);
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
        /// Loads an image by key alone; only the first row is used, and false means no row or an
        /// error.
        /// </summary>
        public bool _Read(int product_image_id)
        {
            bool result = false;
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Image", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_base_Product_Image_id", SqlDbType.Int, product_image_id);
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
        /// Same as the single-argument _Read but also passes a language id to a different
        /// procedure, so language-specific name and description columns can fill the fields.
        /// </summary>
        public bool _Read(int product_image_id, int languageID)
        {
            bool result = false;
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Image_By_ProductID_Language", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(cmd, "@PROD_base_Product_Image_id", SqlDbType.Int, product_image_id);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, languageID);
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
        /// Deletes by key and modifying contact. The later renumbering uses the product id held in
        /// the object, so that must be loaded first.
        /// </summary>
        public bool _Delete()
        {
            bool result = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Product_Image", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@PROD_base_Product_Image_id", SqlDbType.Int, mPROD_base_Product_Image_id);
                Utility.AddParam(cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, mfk_Contact_Id_Modified);

                cmd.ExecuteNonQuery();
                this._UpdatePosition(mfk_PROD_base_Product_id, __PROD_base_Product_Image_id);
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

        private void _FillParams(SqlCommand cmd)
        {
            // A base-class step runs before this image's parameters are added.
            this.parameterizeCommonInfo();

            // InputOutput lets the insert procedure return the generated key through this same
            // parameter.
            Utility.AddParam(cmd, "@PROD_base_Product_Image_id", SqlDbType.Int, ParameterDirection.InputOutput, mPROD_base_Product_Image_id);
            Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, mfk_PROD_base_Product_id);
            Utility.AddParam(cmd, "@fk_PROD_code_ImageLangSetting_id", SqlDbType.Int, mfk_PROD_code_ImageLangSetting_id);
            Utility.AddParam(cmd, "@ImageName", SqlDbType.NVarChar, mImageName);
            Utility.AddParam(cmd, "@Description", SqlDbType.NVarChar, mDescription);
            Utility.AddParam(cmd, "@position", SqlDbType.Int, mposition);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, mfk_language_id);
                        
        }
        /// <summary>
        /// Copies one reader row into the fields after the base class reads its common columns.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            this.readCommon();

            mPROD_base_Product_Image_id = Utility.ToInt32(reader["PROD_base_Product_Image_id"]);
            mfk_PROD_base_Product_id = Utility.ToInt32(reader["fk_PROD_base_Product_id"]);
            mfk_PROD_code_ImageLangSetting_id = Utility.ToInt32(reader["fk_PROD_code_ImageLangSetting_id"]);

            // Position is read without a guard, so a missing or unconvertible column throws out to
            // _Read, which then returns false.
            mposition = Utility.ToInt32(reader["position"]);

            // Each optional column is wrapped so that a missing column, which makes the reader's
            // indexer throw, leaves a default instead; for example, a result with no Description
            // column gives an empty string.
            try
            {
                mImageName = Utility.ToString(reader["ImageName"]);
            }
            catch{
                mImageName = string.Empty;
            }

            try
            {
                mDescription = Utility.ToString(reader["Description"]);
            }
            catch{
                mDescription = string.Empty;
            }

            try
            {
                mfk_language_id = Utility.ToInt32(reader["fk_language_id"]);
            }
            catch
            {
                mfk_language_id = 0;
            }
        }

        /// <summary>
        /// Example: key 0 leads to _Create; after it returns true, the key holds the new id and the
        /// next call goes to _Update.
        /// </summary>
        public bool _Save()
        {
            if (mPROD_base_Product_Image_id > 0) return _Update();
            else return _Create();
        }


        /// <summary>
        /// Lists a product's images for one language; on error the table comes back empty, just as
        /// for a product without images.
        /// </summary>
        public DataTable _GetImageByProductID(int product_id, int language_id)
        {
            DataTable dt = new DataTable();
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Select_Product_Image_By_Product_ID", conn))
                {
                    Utility.AddParam(cmd, "@product_id", SqlDbType.Int, product_id);
                    Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, language_id);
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

        public bool _UpdatePosition(int product_id, int changed_product_image_id)
        {
            bool result = false;
            // Two passes over the product's images that are not hidden. The first numbers every
            // image except the changed one from 1 by position, then by newest date_Modified. The
            // second numbers all of them the same way. Example: A=1, B=2 and C=3, with C changed
            // to 1. The first pass gives A=1 and B=2. If C has the latest date_Modified, the
            // second pass breaks the tie and gives C=1, A=2, B=3.
            string strSQLCmd = @"
update 
PROD_base_Product_Image

set position = num
from PROD_base_Product_Image d1
inner join 
(
select 
PROD_base_Product_Image_id,
position,
row_number() over (order by position asc, date_Modified desc) as num

from PROD_base_Product_Image
where 
    hide = 0 and fk_PROD_base_Product_id=@fk_PROD_base_Product_id
    and PROD_base_Product_Image_id <> @changed_product_image_id
) as d2

on d1.PROD_base_Product_Image_id = d2.PROD_base_Product_Image_id


update 
PROD_base_Product_Image

set position = num
from PROD_base_Product_Image d1
inner join 
(
select 
PROD_base_Product_Image_id,
position,
row_number() over (order by position asc, date_Modified desc) as num

from PROD_base_Product_Image
where 
    hide = 0 and fk_PROD_base_Product_id=@fk_PROD_base_Product_id
) as d2

on d1.PROD_base_Product_Image_id = d2.PROD_base_Product_Image_id

";
            // A local connection that hides the conn member, so the connection the caller will
            // close in its own finally block is left untouched.
            SqlConnection conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand(strSQLCmd, conn);
                // Both parameters are used by name inside the SQL text, which runs as plain text
                // rather than as a stored procedure.
                Utility.AddParam(cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, product_id);
                Utility.AddParam(cmd, "@changed_product_image_id", SqlDbType.Int, changed_product_image_id);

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

        /// <summary>
        /// Asks the procedure whether another image with this name exists for the product; the
        /// current image's id is passed so the procedure can leave that row out.
        /// </summary>
        public bool _IsExist(int current_product_image_id, int product_id, string imagename)
        {
            bool res = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_Check_Exist_Product_Image", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                Utility.AddParam(cmd, "@id", SqlDbType.Int, current_product_image_id);
                Utility.AddParam(cmd, "@product_id", SqlDbType.Int, product_id);
                Utility.AddParam(cmd, "@name", SqlDbType.NVarChar, imagename);

                object oRes = cmd.ExecuteScalar();
                // A null scalar converts to 0 and gives false. A DBNull result throws a cast
                // exception, which is caught, so it also returns false.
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
