/*
 * A list of support statuses read from SUPPORT_STATUS at DB.RenmenexComConStr in status_id order.
 * LoadWithEmpty sets a one-time flag so that the following Load puts a blank entry with StatusID
 * -1 ahead of the database rows.
 */
using System.Web;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace Renmenex.CUManager
{
    public class Support_Statuses : List<Support_Status>
    {
        private bool mAddBlank;

        public void Load()
        {
            // Cleared first so that repeated loads replace the contents instead of appending
            // duplicates.
            Clear();

            string sql = "SELECT status_id, status, created FROM SUPPORT_STATUS ORDER BY status_id";
            using (SqlDataReader sre = SQLHelper.ExecuteReader(DB.RenmenexComConStr, sql))
            {
                if (this.mAddBlank == true)
                {
                    Support_Status blank = new Support_Status();
                    // -1 marks the blank entry at index 0; its other fields keep their defaults.
                    blank.StatusID = -1;
                    Add(blank);
                    // Reset so that later Load calls add no blank entry unless LoadWithEmpty is
                    // called again.
                    mAddBlank = false;
                }

                while (sre.Read())
                {

                    Support_Status obj = new Support_Status();

                    obj.StatusID = DB.ToInt32(sre["status_id"]);
                    obj.Status = DB.ToString(sre["status"]);
                    obj.DateCreated = DB.ToDateTime(sre["created"]);

                    Add(obj);
                }

                sre.Close();
            }
        }

        public void LoadWithEmpty()
        {
            mAddBlank = true;
            Load();
        }
    }
}
