/*
 * Reads every row of CR_PROJECTTYPE into ProjectType objects as soon as a ProjectTypes list is
 * constructed. No language or business-unit filter is applied, so each item carries its
 * BusinessUnitID for callers that need a narrower list.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    //Instanz
    public class ProjectType
    {
        #region Properties

        public int ID { get; set; }
        public string ProjectTypeName { get; set; }
        public int BusinessUnitID { get; set; }

        #endregion
    }

    //Collection
    public class ProjectTypes : List<ProjectType>
    {
        #region Constructors

        public ProjectTypes()
        {
            Load();
        }

        #endregion

        #region Methods

        public void Load()
        {
            // No ORDER BY, so items come in the order the database returns them.
            SqlDataReader reader = DB.ExecuteReader("SELECT * FROM CR_PROJECTTYPE ");

            while (reader.Read())
            {
                ProjectType projectType = new ProjectType();
                projectType.ID = DBTools.ToInt32(reader["projecttype_id"]);
                projectType.ProjectTypeName = DBTools.ToString(reader["projecttype"]);
                projectType.BusinessUnitID = DBTools.ToInt32(reader["businessunit_id"]);
                this.Add(projectType);
            }
            reader.Close();
        }

        #endregion
    }
}
