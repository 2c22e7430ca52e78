/*
 * Keeps the files attached to one support case as a list of SupportFile read from SUPPORT_FILES.
 * Load replaces the contents with every file of a case. LoadLast replaces them with the
 * highest-indexed upload of one filename. Both work out PhysicalName from the filename and
 * file_index, so repeated uploads under the same name get distinct names. GetSupportFileByID
 * searches only what was last loaded.
 */
using System.Data;
using System.Web;
using System.Web.Security;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Data.SqlClient;
using System.Collections.Generic;


namespace Renmenex.Reporting
{
    public class SupportFiles : List<SupportFile>
    {
        /// <summary>
        /// A linear scan of the loaded items that returns the first FileID match, or null; it never
        /// queries the database.
        /// </summary>
        public SupportFile GetSupportFileByID(int FileID)
        {
            foreach (SupportFile item in this)
            {
                if (item.FileID == FileID)
                {
                    return item;
                }
            }

            return null;
        }

        public void Load(int SupportID)
        {
            // Clearing first keeps repeated loads from piling up duplicates.
            this.Clear();

            // Sorting by filename and then file_index keeps all versions of one name together, in
            // upload-index order.
            string strSql = @"SELECT * FROM dbo.SUPPORT_FILES WHERE fk_support_id = @fk_support_id ORDER BY filename, file_index";

            SqlParameter[] parameters = new SqlParameter[]
            {
                new SqlParameter("@fk_support_id", SqlDbType.Int),
            };
            parameters[0].Value = SupportID;

            using (SqlDataReader Reader = SQLHelper.ExecuteReader(strSql, parameters))
            {
                while (Reader.Read())
                {
                    SupportFile sFile = new SupportFile();
                    sFile.FileID = DB.ToInt32(Reader["file_id"]);
                    sFile.Filename = DB.ToString(Reader["filename"]);
                    sFile.SupportID = DB.ToInt32(Reader["fk_support_id"]);
                    sFile.FileIndex = DB.ToInt32(Reader["file_index"]);
                    sFile.FullName = DB.ToString(Reader["fullname"]);
                    sFile.DateUploaded = DB.ToDateTime(Reader["dateuploaded"]);
                    
                    // Index 0 keeps the name as it is; any other index goes before the extension,
                    // so "report.pdf" with index 2 becomes "report (2).pdf".
                    if (sFile.FileIndex == 0)
                    {
                        sFile.PhysicalName = sFile.Filename;
                    }
                    else
                    {
                        sFile.PhysicalName = System.IO.Path.GetFileNameWithoutExtension(sFile.Filename) + " (" + sFile.FileIndex.ToString() + ")" + System.IO.Path.GetExtension(sFile.Filename);
                    }

                    this.Add(sFile);
                }

                Reader.Close();
            }

        }

        /// <summary>
        /// Matches the filename case-insensitively through UPPER on both sides. TOP(1) with
        /// file_index DESC keeps the highest index, so the list ends with zero or one item. file_id
        /// is not selected, so FileID stays 0 here.
        /// </summary>
        public void LoadLast(int SupportID, string Filename)
        {
            this.Clear();

            string strSql = @"SELECT TOP(1) filename, file_index, fk_support_id, fullname, dateuploaded
                           FROM dbo.SUPPORT_FILES
                           WHERE (fk_support_id = @fk_support_id) AND 
                          (UPPER(filename) = UPPER(@filename))
                           ORDER BY filename, file_index DESC";

            SqlParameter[] parameters = new SqlParameter[]
            {
                new SqlParameter("@fk_support_id", SqlDbType.Int),
                new SqlParameter("@filename", SqlDbType.NVarChar, 255),
            };
            parameters[0].Value = SupportID;
            parameters[1].Value = Filename;

            using (SqlDataReader Reader = SQLHelper.ExecuteReader(strSql, parameters))
            {
                while (Reader.Read())
                {
                    SupportFile sFile = new SupportFile();
                    sFile.Filename = DB.ToString(Reader["filename"]);
                    sFile.SupportID = DB.ToInt32(Reader["fk_support_id"]);
                    sFile.FileIndex = DB.ToInt32(Reader["file_index"]);
                    sFile.FullName = DB.ToString(Reader["fullname"]);
                    sFile.DateUploaded = DB.ToDateTime(Reader["dateuploaded"]);

                    // Uses the same naming rule as Load.
                    if (sFile.FileIndex == 0)
                    {
                        sFile.PhysicalName = sFile.Filename;
                    }
                    else
                    {
                        sFile.PhysicalName = System.IO.Path.GetFileNameWithoutExtension(sFile.Filename) + " (" + sFile.FileIndex.ToString() + ")" + System.IO.Path.GetExtension(sFile.Filename);
                    }

                    this.Add(sFile);
                }

                Reader.Close();
            }
        }

    }
}
