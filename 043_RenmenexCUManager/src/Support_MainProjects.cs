/*
 * Lists the main projects of one company, read from the fixed catalog, after a leading blank entry
 * with ProjectID -1. The ContactID is matched against fk_company_id, the column Support_Customers
 * filters on, so a ContactID from that list can be passed straight in.
 */
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Security.Principal;

namespace Renmenex.CUManager
{
    public class Support_MainProjects: List<Support_Project>
    {
        public Support_MainProjects()
        {
        }


        public void Load(int ContactID)
        {
            this.Clear();

            string SQLString = "SELECT main_project_id, project_name FROM dbo.MAIN_PROJECT WHERE fk_company_id = @companyid";
            SqlParameter[] p = new SqlParameter[1];
            p[0] = new SqlParameter("@companyid", SqlDbType.Int);
            p[0].Value = ContactID;

            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQLString ,p))
            {
                // Added before reading, so the list is never empty. No ORDER BY is given, so
                // project rows come in whatever order the server returns them.
                Support_Project mp = new Support_Project();
                mp.ProjectID = -1;
                mp.ProjectName = "";
                this.Add(mp);

                while (DataReader.Read())
                {
                    mp = new Support_Project();
                    mp.ProjectID = DB.ToInt32(DataReader["main_project_id"]);
                    mp.ProjectName = DB.ToString(DataReader["project_name"]);
                    Add(mp);
                }

                DataReader.Close();
            }

        }
    }
}
