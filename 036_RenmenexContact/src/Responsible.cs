/*
 * Lists the contacts related to one company that also have a user account, as id and username
 * pairs sorted by username. The two-argument constructor stores the company id and the status
 * switch, then loads at once. The parameterless constructor leaves the list empty, and Load is
 * private, so it can only be filled through Add.
 */
using System.Collections.Generic;
using System.Linq;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    //Instanz
    public class Responsible
    {
        #region Properties

        public int ID { get; set; }
        public string UserName { get; set; }
        public bool CheckUserStatus { get; set; }

        #endregion
    }

    //Collection
    public class Responsibles : List<Responsible>
    {
        public Responsibles()
        {
        }
        public Responsibles(bool checkUserStatus, int companyId)
        {
            CheckUserStatus = checkUserStatus;
            CompanyID = companyId;
            Load();
        }

        #region Properties

        public bool CheckUserStatus { get; set; }
        public int CompanyID { get; set; }

        #endregion

        #region Methods

        private void Load()
        {
            // A contact is listed when NL_Relation names it as a child of @CompanyID and it has a
            // CU_CONTACT_USER row. DISTINCT keeps one entry when several user rows or relations
            // exist for the same contact.
            string Query = @"Select distinct NL_CONTACT.contact_id, username 
             FROM NL_CONTACT INNER JOIN CU_CONTACT_USER 
             ON NL_CONTACT.contact_id = CU_CONTACT_USER.contact_id 
             where NL_CONTACT.contact_id in ( 
             select child_contact_id from NL_Relation where parent_contact_id= @CompanyID )";
            if (CheckUserStatus)
            {
                // Appended after the subquery's closing parenthesis, this filters the joined user
                // rows, keeping those whose status is not 0.
                Query += " AND CU_CONTACT_USER.status <> 0";
            }
            // Sorted by username, so the list reads alphabetically.
            Query += " ORDER BY username";

            SqlDataReader reader = DB.ExecuteReader(Query, new SqlParameter("CompanyID", CompanyID));

            while (reader.Read())
            {
                Responsible responsible = new Responsible();

                responsible.ID = DBTools.ToInt32(reader["contact_id"]);
                responsible.UserName = DBTools.ToString(reader["username"]);

                this.Add(responsible);
            }
            reader.Close();
        }

        #endregion
    }
}
