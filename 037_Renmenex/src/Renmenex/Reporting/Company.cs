/*
 * Customer queries for the reporting pages, each run through SQLHelper. Search builds a free-text
 * search over NL_CONTACT with one LIKE condition per search word, and binds each word as its own
 * parameter. The other methods bind a customer id to the Int parameter @company and read that
 * customer's single project in state 1, its expense total, or its projects with their expense
 * sums.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;

namespace Renmenex.Reporting
{
    /// <summary>
    /// Enthält Methoden für die Arbeit mit den Kunden
    /// </summary>
    public class company
    {
        /// <summary>
        /// Sucht nach Kunden mit den im Parametern enthaltenen Kriterien.
        /// </summary>
        /// <param name="kunde"></param>
        /// <param name="zusatz"></param>
        /// <param name="ort"></param>
        /// <param name="plz"></param>
        /// <param name="adresse"></param>
        /// <returns></returns>
        public static DataSet Search(string kunde, string zusatz, string ort, string plz, string adresse)
        {
            // The fixed filter ends in a dangling "and ", which is either followed by the search
            // block or trimmed off before the query runs.
            string SQL = @" SELECT contact_id, LTrim(company + ' ' + company_formation) as company, 
                            address_1 as address, postalcode as plz, city, 
                            (SELECT COUNT(main_project_id) AS 'expr1' 
                             FROM MAIN_PROJECT WHERE (fk_company_id = NL_CONTACT.contact_id)) 
                             AS project_count 
                             FROM NL_CONTACT 
                             WHERE (fk_contactstatus_id<> 99 and fk_contacttype_id = 2  and company <> '') and ";

            string SQL_order = " order by company, city";
            string FIELDS = "";
            string[] cri = new String[] { " " };
            string[] parts = new string[0];
            List<SqlParameter> param = new List<SqlParameter>();

            //hole übergebene Kriterien
            if (kunde != "")
            {
                // FIELDS grows into one SQL concatenation of the chosen columns in a fixed order,
                // separated by spaces, so a word matches when it occurs anywhere in that combined
                // text.
                FIELDS += "company ";
                // Criteria must be non-null, with "" meaning unused; a null passes the test above
                // and Split then throws a NullReferenceException.
                parts = kunde.Split(cri, StringSplitOptions.RemoveEmptyEntries);
            }
            if (zusatz != "")
            {
                FIELDS += " + ' ' + company_formation ";
                parts = zusatz.Split(cri, StringSplitOptions.RemoveEmptyEntries);

            }
            if (ort != "")
            {
                FIELDS += " + ' ' + city ";
                parts = ort.Split(cri, StringSplitOptions.RemoveEmptyEntries);

            }
            if (plz != "")
            {
                FIELDS += " + ' ' + postalcode ";
                parts = plz.Split(cri, StringSplitOptions.RemoveEmptyEntries);

            }
            if (adresse != "")
            {
                FIELDS += " + ' ' + address_1 ";
                parts = adresse.Split(cri, StringSplitOptions.RemoveEmptyEntries);
            }

            // When company is not chosen, FIELDS begins with the 8-character separator, which is
            // cut off: a search by city alone turns " + ' ' + city " into " city ".
            if (FIELDS != "" && parts.Length > 0)
            {
                //Wenn + ' ' + am Anfang des Feldnamen erhalten ist, Anfang abschneiden
                if (FIELDS.StartsWith(" + ' ' +"))
                    FIELDS = FIELDS.Substring(8);


                //baue Suchbedingung zusammen
                SQL += " (";
                int partIndex = 0;
                foreach (string part in parts)
                {
                    // The words are joined by AND, so all of them must occur. For kunde "Alpha
                    // Bau" the block reads (company like '%' + @part0 + '%' and company like '%' +
                    // @part1 + '%' ) with @part0 = Alpha and @part1 = Bau; after the loop, its
                    // last "and " is trimmed.
                    string paramName = "@part" + partIndex++;
                    SQL += FIELDS + " like '%' + " + paramName + " + '%' and ";
                    SqlParameter partParam = new SqlParameter(paramName, SqlDbType.NVarChar);
                    partParam.Value = part;
                    param.Add(partParam);
                }

                //lösche eventuell noch vorhandenes letztes AND
                if (SQL.EndsWith("and "))
                    SQL = SQL.Substring(0, SQL.Length - 4);

                SQL += " )";
            }

            //lösche eventuell noch vorhandenes letztes AND
            if (SQL.EndsWith("and "))
                SQL = SQL.Substring(0, SQL.Length - 4);

            // The text still ends in "and " only when no criterion was given or every criterion
            // held only spaces; trimming it leaves the fixed filter as the whole WHERE clause.
            return SQLHelper.ExecuteDataset(SQL + SQL_order, param.ToArray());
        }

        public static string[] GetSingleProject(string kunden_id)
        {
            string SQL = @" SELECT     main_project_id, project_name
                            FROM         MAIN_PROJECT
                            WHERE     (project_state_type_id = 1) AND (fk_company_id = @company)";

            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@company", SqlDbType.Int);
            param[0].Value = kunden_id;

            DataSet ds = SQLHelper.ExecuteDataset(SQL, param);

            // Zero projects and several projects in state 1 both give an empty array, so an id and
            // a name come back only when exactly one project matches.
            if (ds.Tables[0].Rows.Count != 1)
                return new string[0];

            return new string[] { DB.ToString(ds.Tables[0].Rows[0]["main_project_id"]), DB.ToString(ds.Tables[0].Rows[0]["project_name"]) };
        }

        public static Double GetExpenseTotal(string kunden_id)
        {
            string SQL = @" SELECT     SUM(quantity * amount) AS expenses
                            FROM         EXPENSE
                            WHERE     (fk_expense_state_type_id < 2) AND (fk_company_id = @company)";

            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@company", SqlDbType.Int);
            param[0].Value = kunden_id;

            return DB.ToDouble(SQLHelper.GetScalar(SQL, param));
        }

        public static DataSet GetProjectsAndExpenses(string kunden_id, bool limited)
        {
            string SQL = "";

            if (limited)
            {
                // Takes the 7 projects with the latest expense dates among those that have any
                // expense, then sorts them by name. maxdate covers expenses in all states, while
                // the sum counts only states below 2.
                SQL = @" select x.* from(
                         SELECT   top 7  MAIN_PROJECT.project_name, (select max(Expense.expense_date) from expense where expense.fk_main_project_id=main_project_id) as maxdate, (select sum(expense.amount * expense.quantity) from expense where expense.fk_main_project_id=main_project_id  and fk_expense_state_type_id<2) as expenses
                         FROM         MAIN_PROJECT 
                         where (select max(Expense.expense_date) from expense where expense.fk_main_project_id=main_project_id) is not null and fk_company_id=@company
                         order by maxdate desc ) as x
                         order by x.project_name ";
            }
            else
            {
                // Lists every project of the customer. expenses is NULL for a project with no
                // expense below state 2, and this query returns no maxdate column.
                SQL = @" SELECT    MAIN_PROJECT.project_name, (select sum(expense.amount * expense.quantity) from expense where expense.fk_main_project_id=main_project_id and fk_expense_state_type_id<2) as expenses
                         FROM      MAIN_PROJECT 
                         where fk_company_id=@company 
                         order by project_name asc";
            }

            SqlParameter[] param = new SqlParameter[1];
            param[0] = new SqlParameter("@company", SqlDbType.Int);
            param[0].Value = kunden_id;

            return SQLHelper.ExecuteDataset(SQL, param);
        }
    }
}
