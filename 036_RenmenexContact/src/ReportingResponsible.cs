/*
 * Reads responsibility types from RESPONSIBILITY_TYP. A ReportingResponsible loads one entry by
 * ID, and ReportingResponsibles loads every active entry as soon as it is constructed. Each entry
 * exposes only its id and its name column, which is stored as UserName.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    public class ReportingResponsible
    {
        #region Constructors

        public ReportingResponsible()
        {
        }

        #endregion

        #region Properties

        public int ID { get; set; }
        public string UserName { get; set; }

        #endregion

        #region Methods

        public void Load()
        {
            // Set ID before calling; the row is looked up by responsibility_typ_id.
            SqlDataReader reader = DB.ExecuteReader(@"Select * 
				  FROM RESPONSIBILITY_TYP
				  WHERE responsibility_typ_id = @ID", new SqlParameter("ID", ID));

            // If no row matches, ID and UserName keep their previous values.
            if (reader.Read())
            {
                ID = DBTools.ToInt32(reader["responsibility_typ_id"]);
                UserName = DBTools.ToString(reader["name"]);

            }

            reader.Close();
        }
        #endregion
    }

    public class ReportingResponsibles : List<ReportingResponsible>
    {
        #region Constructors

        public ReportingResponsibles()
        {
            Load();
        }

        #endregion

        #region Methods

        private void Load()
        {
            // Only rows with active = 1 are listed, in ascending id order.
            SqlDataReader reader = DB.ExecuteReader(@"Select * 
			 FROM RESPONSIBILITY_TYP
             WHERE active=1 
             ORDER BY responsibility_typ_id ");

            while (reader.Read())
            {
                ReportingResponsible responsibles = new ReportingResponsible();

                responsibles.ID = DBTools.ToInt32(reader["responsibility_typ_id"]);
                responsibles.UserName = DBTools.ToString(reader["name"]);

                this.Add(responsibles);
            }
            reader.Close();
        }

        #endregion
    }
}
