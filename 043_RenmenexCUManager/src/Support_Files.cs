/*
 * Loads the files attached to one support ID from the fixed catalog and derives a physical name
 * for each, adding " (n)" before the extension for a file stored under index n. Load returns all
 * files of a support ID, while LoadLast returns at most one: the highest-indexed copy of a given
 * name. Both clear the list first, and GetSupportFileByID searches whatever was loaded last.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.IO;

namespace Renmenex.CUManager
{
    public class Support_Files: List<Support_File>
    {
        public Support_Files()
        {
        }

        /// <summary>
        /// Linear scan that returns the first entry with that ID, or null when none matches or
        /// nothing is loaded.
        /// </summary>
        public Support_File GetSupportFileByID(int FileID)
        {
            foreach (Support_File entry in this)
            {
                if (entry.FileID == FileID)
                    return entry;
            }

            return null;
        }

        public void Load(int SupportID)
        {
            this.Clear();

            // Sorted by filename and then by index, so copies of the same name sit together.
            string SQLString = "SELECT * FROM dbo.SUPPORT_FILES WHERE fk_support_id = @fk_support_id ORDER BY filename, file_index";
            SqlParameter[] p = new SqlParameter[1];
            p[0] = new SqlParameter("@fk_support_id", SqlDbType.Int);
            p[0].Value = SupportID;

            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQLString, p))
            {
                while (DataReader.Read())
                {
                    Support_File file = new Support_File();
                    file.FileID = DB.ToInt32(DataReader["file_id"]);
                    file.Filename = DB.ToString(DataReader["filename"]);
                    file.SupportID = DB.ToInt32(DataReader["fk_support_id"]);
                    file.FileIndex = DB.ToInt32(DataReader["file_index"]);
                    file.FullName = DB.ToString(DataReader["fullname"]);
                    file.DateUploaded = DB.ToDateTime(DataReader["dateuploaded"]);

                    // Filename "report.pdf" with FileIndex 2 gives "report (2).pdf", and index 0
                    // keeps "report.pdf". A name without an extension, such as "notes" with index
                    // 1, gives "notes (1)".
                    if (file.FileIndex == 0)
                        file.PhysicalName = file.Filename;
                    else
                        file.PhysicalName = Path.GetFileNameWithoutExtension(file.Filename) + " (" + file.FileIndex.ToString() + ")" + Path.GetExtension(file.Filename);

                    this.Add(file);
                }

                DataReader.Close();
            }
        }
        public void LoadLast(int SupportID, string Filename)
        {
            this.Clear();

            // UPPER on both sides makes the name match case-insensitive, and file_index DESC with
            // TOP(1) picks the highest index; of indices 0, 1 and 2, the row with 2 is returned.
            // file_id is not selected, so FileID keeps its default of 0.
            string SQLString = 
           @"SELECT TOP(1) filename, file_index, fk_support_id, fullname, dateuploaded
                           FROM dbo.SUPPORT_FILES
                           WHERE (fk_support_id = @fk_support_id) AND 
                          (UPPER(filename) = UPPER(@filename))
                           ORDER BY filename, file_index DESC";
            SqlParameter[] p = new SqlParameter[2];
            p[0] = new SqlParameter("@fk_support_id", SqlDbType.Int);
            p[0].Value = SupportID;
            p[1] = new SqlParameter("@filename", SqlDbType.NVarChar, 255);
            p[1].Value =Filename;

            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQLString, p))
            {
                // Reads like Load, but the query yields zero or one row, so the list stays empty
                // when no file of that name exists.
                while (DataReader.Read())
                {
                    Support_File file = new Support_File();
                    file.Filename = DB.ToString(DataReader["filename"]);
                    file.SupportID = DB.ToInt32(DataReader["fk_support_id"]);
                    file.FileIndex = DB.ToInt32(DataReader["file_index"]);
                    file.FullName = DB.ToString(DataReader["fullname"]);
                    file.DateUploaded = DB.ToDateTime(DataReader["dateuploaded"]);

                    if (file.FileIndex == 0)
                        file.PhysicalName = file.Filename;
                    else
                        file.PhysicalName = Path.GetFileNameWithoutExtension(file.Filename) + " (" + file.FileIndex.ToString() + ")" + Path.GetExtension(file.Filename);

                    this.Add(file);
                }

                DataReader.Close();
            }
        }
    }
}
