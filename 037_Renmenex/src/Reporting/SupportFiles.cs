/*
 * Holds the files stored in dbo.SUPPORT_FILES for one support id, loaded with parameterized
 * queries through SQLHelper. Load fills the whole set, while LoadLast replaces the list with the
 * highest-index file matching a name. GetSupportFileByID finds an entry already in memory, and
 * both loaders derive PhysicalName from Filename and FileIndex the same way.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;

using Renmenex.Reporting;

namespace Reporting
{
    public class SupportFiles : List<SupportFile>
    {
        /// <summary>
        /// Returns support file by id
        /// </summary>
        public SupportFile GetSupportFileByID(int FileID)
        {
            // Searches only what the last load put in the list and returns the first match or
            // null. After LoadLast every FileID is 0, because that query does not select file_id.
            foreach (SupportFile item in this)
                if (item.FileID == FileID)
                    return item;

            return null;
        }

        /// <summary>
        /// Load support files
        /// </summary>
        public void Load(int SupportID)
        {
            // Clearing first means each Load replaces rather than appends. Rows come sorted by
            // filename and then by file_index.
            Clear();

            string SQL = "SELECT * FROM dbo.SUPPORT_FILES WHERE fk_support_id = @fk_support_id ORDER BY filename, file_index";

            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@fk_support_id", SqlDbType.Int);
            param[0].Value = SupportID;

            using (SqlDataReader rdr = Renmenex.Reporting.SQLHelper.ExecuteReader(SQL, param))
            {
                while (rdr.Read())
                {
                    SupportFile file = new SupportFile();

                    file.FileID = DB.ToInt32(rdr["file_id"]);
                    file.Filename = DB.ToString(rdr["filename"]);
                    file.SupportID = DB.ToInt32(rdr["fk_support_id"]);
                    file.FileIndex = DB.ToInt32(rdr["file_index"]);
                    file.FullName = DB.ToString(rdr["fullname"]);
                    file.DateUploaded = DB.ToDateTime(rdr["dateuploaded"]);
                    // Filename report.pdf with FileIndex 2 gives report (2).pdf, and index 0 keeps
                    // report.pdf unchanged.
                    if (file.FileIndex == 0)
                        file.PhysicalName = file.Filename;
                    else
                        file.PhysicalName = Path.GetFileNameWithoutExtension(file.Filename) + " (" + file.FileIndex.ToString() + ")" + Path.GetExtension(file.Filename); 

                    Add(file);
                }
                rdr.Close();
            }
        }

        /// <summary>
        /// The filename match ignores case through UPPER on both sides. Ordering file_index
        /// descending with TOP(1) leaves at most one entry, the highest index for that name, or an
        /// empty list if none exists.
        /// </summary>
        public void LoadLast(int SupportID, string Filename)
        {
            Clear();

            string SQL = @"SELECT TOP(1) filename, file_index, fk_support_id, fullname, dateuploaded
                           FROM dbo.SUPPORT_FILES
                           WHERE (fk_support_id = @fk_support_id) AND 
                          (UPPER(filename) = UPPER(@filename))
                           ORDER BY filename, file_index DESC";

            SqlParameter[] param = new SqlParameter[2];
            param[0] = new SqlParameter("@fk_support_id", SqlDbType.Int);
            param[0].Value = SupportID;
            param[1] = new SqlParameter("@filename", SqlDbType.NVarChar, 255);
            param[1].Value = Filename;

            using (SqlDataReader rdr = Renmenex.Reporting.SQLHelper.ExecuteReader(SQL, param))
            {
                while (rdr.Read())
                {
                    SupportFile file = new SupportFile();

                    file.Filename = DB.ToString(rdr["filename"]);
                    file.SupportID = DB.ToInt32(rdr["fk_support_id"]);
                    file.FileIndex = DB.ToInt32(rdr["file_index"]);
                    file.FullName = DB.ToString(rdr["fullname"]);
                    file.DateUploaded = DB.ToDateTime(rdr["dateuploaded"]);
                    if (file.FileIndex == 0)
                        file.PhysicalName = file.Filename;
                    else
                        file.PhysicalName = Path.GetFileNameWithoutExtension(file.Filename) + " (" + file.FileIndex.ToString() + ")" + Path.GetExtension(file.Filename);

                    Add(file);
                }
                rdr.Close();
            }
        }

    }
}
