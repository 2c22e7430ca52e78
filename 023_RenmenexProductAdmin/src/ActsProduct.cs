/*
 * Runs product searches, download-type lookups, file-size checks and the download list against SQL
 * Server. Each query builds a stored-procedure command on the connection held by the instance. It
 * adds typed parameters through Utility.AddParam and fills a new DataTable through a
 * SqlDataAdapter. The constructor takes the connection from DBManager, and _GetAllDownloads
 * replaces it with a fresh one. Every query reassigns the shared cmd and da fields, so they only
 * ever point at the most recent query.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.IO;
using System.Web;
using System.Web.UI;

using Renmenex.Product;


namespace Renmenex.ProductAdmin
{
    public class ActsProduct
    {
        /// <summary>
        /// Reused by every query method; each call overwrites it, so it holds only the last adapter
        /// or command built.
        /// </summary>
        protected SqlDataAdapter da;
        protected SqlCommand cmd;
        protected SqlConnection conn;

        public ActsProduct()
        {
            conn = DBManager.GetConnection();
        }

        //-------- searchProductByName ---------//
        public DataTable searchProductByName(string keyword, int langid)
        {
            DataTable dt = new DataTable();

            // The keyword parameter is bound as NVarChar(100), so any text-matching rule lives in
            // the stored procedure, not here.
            cmd = new SqlCommand("udsp_PROD_Search_Product_ByName", conn);
            cmd.CommandType = CommandType.StoredProcedure;

            Utility.AddParam(cmd, "@keyword", SqlDbType.NVarChar, 100, keyword);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, langid);

            da = new SqlDataAdapter(cmd);
            // SqlDataAdapter.Fill opens the connection if it is closed and closes it again
            // afterwards, so no explicit Open call is needed.
            da.Fill(dt);
            return dt;
        }

        //-------- searchProductByNr ---------//
        public DataTable searchProductByNr(string keyword, int langid)
        {
            DataTable dt = new DataTable();

            cmd = new SqlCommand("udsp_PROD_Search_Product_ByNr", conn);
            cmd.CommandType = CommandType.StoredProcedure;

            Utility.AddParam(cmd, "@keyword", SqlDbType.NVarChar, 100, keyword);
            Utility.AddParam(cmd, "@fk_language_id", SqlDbType.Int, langid);

            da = new SqlDataAdapter(cmd);
            da.Fill(dt);
            return dt;
        }
      
        //--------  downloadTypes  -----------//
        public DataTable downloadTypes(int langID)
        {
            // Delegates to the model: the language id set on it filters the rows that _ReadAll
            // returns.
            Model_PROD_code_Download_Type dtype = new Model_PROD_code_Download_Type();
            dtype.__fk_language_id = langID;

            return dtype._ReadAll();
        }

        //--------  GetFilesize  -----------//
        public static long GetFilesize(string filepath)
        {
            // Returns 0 for a missing path, so callers cannot tell a missing file from an empty
            // one.
            int filesize = 0;
            if (File.Exists(filepath))
            {
                FileInfo mfinfo = new FileInfo(filepath);
                return mfinfo.Length;
            }
            return filesize;
        }

        //--------  _GetAllDownloads  -----------//
        public DataTable _GetAllDownloads(int langID)
        {
            DataTable dt = new DataTable();

            try
            {
                // Takes a new connection from DBManager and replaces the one held since
                // construction.
                conn = DBManager.GetConnection();
                using (cmd = new SqlCommand("udsp_PROD_Get_Downloads_All", conn))
                {
                    Utility.AddParam(cmd, "@LangID", SqlDbType.Int, langID);
                    cmd.CommandType = CommandType.StoredProcedure;
                    SqlDataAdapter daTreeLevel = new SqlDataAdapter(cmd);
                    daTreeLevel.Fill(dt);
                }
            }
            catch (Exception)
            {
            }

            // Any exception from building or filling is caught, and the table is returned as
            // filled so far, which is usually empty.
            return dt;
        }
    }//class
}
