/*
 * Loads, inserts, updates and deletes one article, together with its per-language name and
 * description, through stored procedures, and lists a product's articles as a DataTable. Each
 * operation gets a connection from DBManager and keeps it and a new command in the inherited
 * fields. For the insert and update procedures, _FillParams binds every field as a parameter.
 * _Save picks insert or update from the article id, and the insert reads the new article and name
 * ids back from InputOutput parameters. Set __fk_language_id before _Read, since that value
 * selects which language row is returned.
 */
using System;
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Product
{
    public class Model_PROD_base_Article : ModelBase
    {
        private int mPROD_base_Article_id;
        private int mfk_PROD_base_Product_id;
        private string marticle_nr;
        private bool mactive;
        private int mPosition;

        /// <summary>
        /// Name and description are stored per language under their own id, separate from the
        /// article id.
        /// </summary>
        private int mPROD_base_Article_Name_id;
        private int mfk_language_id;
        private string marticle_name;
        private string mdescription;

        public int __PROD_base_Article_id
        {
            get { return mPROD_base_Article_id; }
            set { mPROD_base_Article_id = value; }
        }

        public int __fk_PROD_base_Product_id
        {
            get { return mfk_PROD_base_Product_id; }
            set { mfk_PROD_base_Product_id = value; }
        }

        public string __article_nr
        {
            get { return marticle_nr; }
            set { marticle_nr = value; }
        }

        public bool __active
        {
            get { return mactive; }
            set { mactive = value; }
        }

        public int __position
        {
            get { return mPosition; }
            set { mPosition = value; }
        }

        public int __PROD_base_Article_Name_id
        {
            get { return mPROD_base_Article_Name_id; }
            set { mPROD_base_Article_Name_id = value; }
        }

        public int __fk_language_id
        {
            get { return mfk_language_id; }
            set { mfk_language_id = value; }
        }

        public string __article_name
        {
            get { return marticle_name; }
            set { marticle_name = value; }
        }

        public string __description
        {
            get { return mdescription; }
            set { mdescription = value; }
        }

        public bool _Create()
        {
            // Any exception is swallowed below, so false is the only sign of failure and the ids
            // are not updated then.
            bool valid = false;
            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_InsertArticle", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();
                // The procedure writes the new ids into the InputOutput parameters; once a
                // positive article id is stored, later calls to _Save go to _Update.
                __PROD_base_Article_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Article_id"].Value);
                __PROD_base_Article_Name_id = Utility.ToInt32(cmd.Parameters["@PROD_base_Article_Name_id"].Value);
                valid = true;
            }
            catch (Exception ex)
            {
            }
            finally
            {
                // Closes the connection whether or not the insert failed.
                if (conn != null && conn.State != System.Data.ConnectionState.Closed)
                    conn.Close();
            }

            return valid;
        }

        /// <summary>
        /// Runs the update procedure with the same full parameter set as the insert, keyed by the
        /// article id in mPROD_base_Article_id; returns false if any exception is thrown.
        /// </summary>
        public bool _Update()
        {
            bool valid = false;
            conn = DBManager.GetConnection();
            try
            {
                cmd = new SqlCommand("udsp_PROD_UpdateArticle", conn);
                cmd.CommandType = CommandType.StoredProcedure;

                _FillParams(cmd);
                cmd.ExecuteNonQuery();
                valid = true;
            }
            catch
            {
            }
            return valid;
        }

        /// <summary>
        /// Fills this instance from the row for article_id in the language held in mfk_language_id;
        /// returns false when no row comes back or an exception is thrown.
        /// </summary>
        public bool _Read(int article_id)
        {
            bool loaded = false;
            try
            {
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_SelectArticle", conn))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    Utility.AddParam(this.cmd, "@PROD_base_Article_id", SqlDbType.Int, article_id);
                    Utility.AddParam(this.cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);

                    reader = cmd.ExecuteReader();

                    // Only the first row is used; any further rows are ignored.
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
                // Covers the case where an exception skipped the Close above.
                if (reader != null && !reader.IsClosed)
                    reader.Close();

                if (conn != null && conn.State != System.Data.ConnectionState.Closed)
                    conn.Close();
            }

            return loaded;
        }

        /// <summary>
        /// Deletes by the article id currently held in the field, so load or set
        /// __PROD_base_Article_id first; a zero id is still sent.
        /// </summary>
        public bool _Delete()
        {
            bool valid = false;
            conn = DBManager.GetConnection();

            try
            {
                cmd = new SqlCommand("udsp_PROD_Delete_Article", conn);
                Utility.AddParam(this.cmd, "@PROD_base_Article_id", SqlDbType.Int, this.__PROD_base_Article_id);
                cmd.CommandType = CommandType.StoredProcedure;
                cmd.ExecuteNonQuery();
                valid = true;
            }
            catch
            {
            }

            return valid;
        }

        /// <summary>
        /// Binds every field for both insert and update; the two id parameters are InputOutput so
        /// the insert procedure can return the new ids.
        /// </summary>
        private void _FillParams(SqlCommand cmd)
        {
            Utility.AddParam(this.cmd, "@PROD_base_Article_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_base_Article_id);
            Utility.AddParam(this.cmd, "@fk_PROD_base_Product_id", SqlDbType.Int, this.mfk_PROD_base_Product_id);
            Utility.AddParam(this.cmd, "@article_nr", SqlDbType.NVarChar, 50, this.marticle_nr);
            Utility.AddParam(this.cmd, "@active", SqlDbType.Bit, this.mactive);
            Utility.AddParam(this.cmd, "@position", SqlDbType.Int, this.mPosition);
            // Contact
            Utility.AddParam(this.cmd, "@fk_Contact_Id_Modified", SqlDbType.Int, this.mfk_Contact_Id_Modified);
            Utility.AddParam(this.cmd, "@fk_Contact_Id_Created", SqlDbType.Int, this.mfk_Contact_Id_Created);
            // fk_language_id
            Utility.AddParam(this.cmd, "@PROD_base_Article_Name_id", SqlDbType.Int, ParameterDirection.InputOutput, this.mPROD_base_Article_Name_id);
            Utility.AddParam(this.cmd, "@fk_language_id", SqlDbType.Int, this.mfk_language_id);
            Utility.AddParam(this.cmd, "@article_name", SqlDbType.NVarChar, this.marticle_name);
            Utility.AddParam(this.cmd, "@description", SqlDbType.NVarChar, this.mdescription);
            Utility.AddParam(this.cmd, "@hide", SqlDbType.Bit, this.mhide);
        }

        /// <summary>
        /// Copies one row into the fields; fk_language_id and the common audit columns are not
        /// read, so mfk_language_id keeps the value used for the query.
        /// </summary>
        private void _FillFields(SqlDataReader reader)
        {
            mPROD_base_Article_id = Utility.ToInt32(reader["PROD_base_Article_id"]);
            mfk_PROD_base_Product_id = Utility.ToInt32(reader["fk_PROD_base_Product_id"]);
            marticle_nr = Utility.ToString(reader["article_nr"]);
            mactive = Utility.ToBoolean(reader["active"]);
            mPosition = Utility.ToInt32(reader["position"]);
            // Language
            marticle_name = Utility.ToString(reader["article_name"]);
            mdescription = Utility.ToString(reader["description"]);
        }

        public bool _Save()
        {
            // An id of 0, the default for a new instance, routes to _Create; an id of 42, for
            // example, routes to _Update.
            if (this.mPROD_base_Article_id > 0)
                return this._Update();
            return this._Create();
        }

        /// <summary>
        /// Returns all article rows of productID in language langID as the procedure shapes them;
        /// there is no exception handling here, so database errors reach the caller.
        /// </summary>
        public DataTable _GetArticlesByProductID(int productID, int langID)
        {
            DataTable res = new DataTable();

            conn = DBManager.GetConnection();
            using (cmd = new SqlCommand("udsp_PROD_Get_Articles_ByProductID", conn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                Utility.AddParam(cmd, "ProductID", SqlDbType.Int, productID);
                Utility.AddParam(cmd, "LangID", SqlDbType.Int, langID);

                SqlDataAdapter da = new SqlDataAdapter(cmd);
                da.Fill(res);
            }

            return res;
        }

        /// <summary>
        /// Sends only the product id taken from mfk_PROD_base_Product_id; valid starts true and
        /// becomes false only if ExecuteNonQuery throws.
        /// </summary>
        public bool _UpdatePosition()
        {
            bool valid = true;

            conn = DBManager.GetConnection();
            using (cmd = new SqlCommand("udsp_PROD_UpdatePosition_Article", conn))
            {
                cmd.CommandType = CommandType.StoredProcedure;
                Utility.AddParam(cmd, "@PROD_base_Product_id", SqlDbType.Int, this.mfk_PROD_base_Product_id); 

                try
                {
                    cmd.ExecuteNonQuery();
                }
                catch (Exception ex)
                {
                    valid = false;
                }
            }

            return valid;
        }
    }
}
