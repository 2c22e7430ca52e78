/*
 * Loads customer companies from the fixed catalog: the contacts referenced as company by at least
 * one MAIN_PROJECT row with contact type 2, one entry each, sorted by company name. LoadWithEmpty
 * puts an "Alle" entry with ContactID -1 in front of them.
 */
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.CUManager
{
    public class Support_Customers: List<Support_Customer>
    {
        /// <summary>
        /// One-shot flag: LoadWithEmpty sets it, and Load resets it once the extra entry is added,
        /// so a later plain Load returns only real customers.
        /// </summary>
        private bool mAddBlank = false;

        public Support_Customers()
        {
        }

        public void Load()
        {
            // Clearing first means each call replaces the list rather than appending to it.
            this.Clear();

            // GROUP BY on both columns keeps one row per contact even when several projects refer
            // to it.
            string SQLString =
@"
            SELECT TOP (100) PERCENT contact_id, company
            FROM   dbo.NL_CONTACT
            WHERE  (contact_id IN (SELECT fk_company_id FROM dbo.MAIN_PROJECT WHERE (fk_contacttype_id = 2)))
            GROUP  BY company, contact_id
            ORDER  BY company";

            using (SqlDataReader DataReader = SQLHelper.ExecuteReader(DB.RenmenexComConStr, SQLString))
            {
                if (mAddBlank)
                {
                    Support_Customer Empty = new Support_Customer();
                    Empty.ContactID = -1;
                    Empty.CompanyName = "Alle";
                    Add(Empty);
                    mAddBlank = false;
                }

                while (DataReader.Read())
                {
                    Support_Customer support_customer = new Support_Customer();
                    support_customer.ContactID = DB.ToInt32(DataReader["contact_id"]);
                    support_customer.CompanyName = DB.ToString(DataReader["company"]);
                    Add(support_customer);
                }

                DataReader.Close();
            }
        }

        public void LoadWithEmpty()
        {
            mAddBlank = true;
            Load();
        }
    }
}
