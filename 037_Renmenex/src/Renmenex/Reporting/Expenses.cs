/*
 * Reads, inserts, updates and deletes rows of the EXPENSE table, and fills two report lookup
 * dropdowns. The constructor loads one expense, joined to its company in NL_CONTACT and its
 * project in MAIN_PROJECT, into private fields that the properties expose. The static Insert and
 * Update methods wrap their loosely typed arguments in typed SqlParameters and pass them to
 * Utility.InsertData or Utility.UpdateData. GetExpenses returns the expenses of one contact on one
 * day as a DataSet. The static methods share no state, and setting a property changes only the
 * object, never the database.
 */
using System;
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
    /// <summary>
    /// Holds the values of a single expense read by the constructor, plus static helpers that work
    /// on the EXPENSE table directly.
    /// </summary>
    public class Expenses
    {

        public int CUContact_id
        {
            get { return mCUContact_id; }
            set { mCUContact_id = value; }
        }
        public int ProfitableId
        {
            get { return mProfitableId; }
            set { mProfitableId = value; }
        }

        public int StatusId
        {
            get { return mStatusId; }
            set { mStatusId = value; }
        }

        public string ProjectName
        {
            get { return mProjectName; }
            set { mProjectName = value; }
        }

        public int ProjectId
        {
            get { return mProjectId; }
            set { mProjectId = value; }
        }

        public string Company
        {
            get { return mCompany; }
            set { mCompany = value; }
        }

        public int CustomerId
        {
            get { return mCustomerId; }
            set { mCustomerId = value; }
        }

        public string Description
        {
            get { return mDescription; }
            set { mDescription = value; }
        }

        public int Quantity
        {
            get { return mQuantity; }
            set { mQuantity = value; }
        }

        public double Amount
        {
            get { return mAmount; }
            set { mAmount = value; }
        }

        /// <summary>
        /// The id arrives as a string but is bound to an Int parameter, so ADO.NET converts it when
        /// the command runs, and a non-numeric id fails at that point rather than here.
        /// </summary>
        public Expenses(string id)
        {

            // Both joins are INNER JOINs, so an expense whose company or main project row is
            // missing returns no row, and the object keeps its default values.
            string strSql = " SELECT     EXPENSE.expense_id, EXPENSE.fk_company_id, EXPENSE.fk_main_project_id, EXPENSE.fk_service_type_id, " +
                            "EXPENSE.expense_date, EXPENSE.description, EXPENSE.quantity, EXPENSE.amount, " +
                            "EXPENSE.fk_expense_state_type_id, EXPENSE.fk_responsibility_typ_id,  EXPENSE.profitable, EXPENSE.fk_cu_contact_id, " +
                            "EXPENSE.created, EXPENSE.modified, EXPENSE.created_uid, EXPENSE.modified_uid, MAIN_PROJECT.project_name, NL_CONTACT.company, (quantity*amount) as total" +
                            " FROM         NL_CONTACT INNER JOIN" +
                            " EXPENSE ON NL_CONTACT.contact_id = EXPENSE.fk_company_id INNER JOIN" +
                            " MAIN_PROJECT ON EXPENSE.fk_main_project_id = MAIN_PROJECT.main_project_id" +
                            " WHERE     expense_id=@id ";


            SqlParameter[] parameters = new SqlParameter[]
            {

                new SqlParameter("@id", SqlDbType.Int)

            };

            // Only the value is set here; the SqlDbType.Int given above decides how it is sent.
            parameters[0].Value = id;

            using (System.Data.SqlClient.SqlDataReader reader = SQLHelper.ExecuteReader(strSql, parameters))
            {

                // Only the first row is read; when nothing matches, amounts and ids stay 0 and the
                // strings stay null.
                if (reader.Read())
                {

                    mAmount = DB.ToDouble(reader["amount"]);
                    mQuantity = DB.ToInt32(reader["quantity"]);
                    mDescription = DB.ToString(reader["description"]);
                    mCustomerId = DB.ToInt32(reader["fk_company_id"]);
                    mCompany = DB.ToString(reader["company"]);
                    mProjectId = DB.ToInt32(reader["fk_main_project_id"]);
                    mProjectName = DB.ToString(reader["project_name"]);
                    mStatusId = DB.ToInt32(reader["fk_expense_state_type_id"]);
                    // The profitable column is stored in ProfitableId and read as an integer.
                    mProfitableId = DB.ToInt32(reader["profitable"]);
                    mCUContact_id = DB.ToInt32(reader["fk_cu_contact_id"]);

                }

                reader.Close();
            }

        }

        /// <summary>
        /// Each argument is an object so callers can pass raw control values or nulls, and
        /// Utility.CreateParam turns each one into a typed parameter. The method returns the
        /// integer from Utility.InsertData unchanged. Description is declared as NVarChar with
        /// length 255, and created and created_uid are passed in by the caller rather than set
        /// here.
        /// </summary>
        public static int Insert(object fk_cu_contact_id, object expense_date, object quantity, object amount,
            object description, object fk_expense_state_type_id, object fk_company_id, object fk_main_project_id,
            object profitable, object created, object created_uid)
        {
            List<SqlParameter> Parameters = new List<SqlParameter>();
            // The parameter names match the EXPENSE columns that the constructor reads back, such
            // as fk_cu_contact_id and fk_expense_state_type_id.
            Parameters.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));
            Parameters.Add(Utility.CreateParam("@expense_date", SqlDbType.DateTime, expense_date));
            Parameters.Add(Utility.CreateParam("@quantity", SqlDbType.Money, quantity));
            Parameters.Add(Utility.CreateParam("@amount", SqlDbType.Money, amount));
            Parameters.Add(Utility.CreateParam("@description", SqlDbType.NVarChar, 255, description));
            Parameters.Add(Utility.CreateParam("@fk_expense_state_type_id", SqlDbType.Int, fk_expense_state_type_id));
            Parameters.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            Parameters.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            Parameters.Add(Utility.CreateParam("@profitable", SqlDbType.Int, profitable));
            Parameters.Add(Utility.CreateParam("@created", SqlDbType.DateTime, created));
            Parameters.Add(Utility.CreateParam("@created_uid", SqlDbType.Int, created_uid));

            return Utility.InsertData("EXPENSE", Parameters.ToArray());

        }

        /// <summary>
        /// Builds the same kind of parameter list as Insert, with modified and modified_uid in
        /// place of the created pair, then updates the row identified by expense_id.
        /// </summary>
        public static int Update(object expense_id, object fk_cu_contact_id, object expense_date, object quantity,
            object amount, object description, object fk_expense_state_type_id, object fk_company_id,
            object fk_main_project_id, object profitable, object modified, object modified_uid)
        {
            List<SqlParameter> Parameters = new List<SqlParameter>();
            Parameters.Add(Utility.CreateParam("@fk_cu_contact_id", SqlDbType.Int, fk_cu_contact_id));
            Parameters.Add(Utility.CreateParam("@expense_date", SqlDbType.DateTime, expense_date));
            Parameters.Add(Utility.CreateParam("@quantity", SqlDbType.Char, quantity));
            Parameters.Add(Utility.CreateParam("@amount", SqlDbType.Money, amount));
            Parameters.Add(Utility.CreateParam("@description", SqlDbType.NVarChar, 255, description));
            Parameters.Add(Utility.CreateParam("@fk_expense_state_type_id", SqlDbType.Int, fk_expense_state_type_id));
            Parameters.Add(Utility.CreateParam("@fk_company_id", SqlDbType.Int, fk_company_id));
            Parameters.Add(Utility.CreateParam("@fk_main_project_id", SqlDbType.Int, fk_main_project_id));
            Parameters.Add(Utility.CreateParam("@profitable", SqlDbType.Int, profitable));
            Parameters.Add(Utility.CreateParam("@modified", SqlDbType.DateTime, modified));
            Parameters.Add(Utility.CreateParam("@modified_uid", SqlDbType.Int, modified_uid));
            // The value returned by UpdateData is not kept.
            Utility.UpdateData("EXPENSE", Parameters.ToArray(), expense_id);

            // The caller gets back the id it passed in, converted with DB.ToInt32, and not a count
            // of changed rows.
            return DB.ToInt32(expense_id);

        }

        /// <summary>
        /// The table name is a constant literal put into the SQL text through string.Format, so no
        /// caller input reaches this query. Ordering by id keeps the dropdown entries in type-id
        /// order.
        /// </summary>
        public static void FillReportProfitabilityDropDown(ref DropDownList DropDown)
        {

            string strSql = string.Format(
                    @"
                    SELECT report_profitability_type_id, profitability_name
                    FROM {0} 
                    ORDER BY report_profitability_type_id
                    ", "REPORT_PROFITABILITY_TYPE");

            Utility.FillDropDown(ref DropDown, strSql);
        }

        /// <summary>
        /// Loads report state types into the dropdown in id order, built the same way as the
        /// profitability list.
        /// </summary>
        public static void FillReportStatusDropDown(ref DropDownList DropDown)
        {

            string strSql = string.Format(
                    @"
                    SELECT report_state_type_id, state_name
                    FROM {0}
                    ORDER BY report_state_type_id
                 ", "REPORT_STATE_TYPE");

            Utility.FillDropDown(ref DropDown, strSql);

        }

        /// <summary>
        /// The date is sent as text and turned into a DATETIME by SQL Server with style 104, which
        /// reads it as day.month.year with a four-digit year. Because the WHERE clause tests for
        /// equality, only expenses whose stored expense_date equals exactly midnight of that day
        /// match. The contact id string is bound to an Int parameter. Each row also carries total,
        /// computed in SQL as quantity*amount; for example, quantity 3 and amount 12.5 give 37.5.
        /// </summary>
        public static DataSet GetExpenses(string date, string contact)
        {

            string strSql = " SELECT     EXPENSE.expense_id, EXPENSE.fk_company_id, EXPENSE.fk_main_project_id, EXPENSE.fk_sub_project_id, EXPENSE.fk_service_type_id, " +
                            "EXPENSE.username, EXPENSE.expense_date, EXPENSE.description, EXPENSE.fk_support_id, EXPENSE.quantity, EXPENSE.amount, " +
                            "EXPENSE.fk_expense_state_type_id, EXPENSE.fk_responsibility_typ_id, EXPENSE.stamp, EXPENSE.profitable, EXPENSE.fk_cu_contact_id, " +
                            "EXPENSE.created, EXPENSE.modified, EXPENSE.created_uid, EXPENSE.modified_uid, MAIN_PROJECT.project_name, NL_CONTACT.company, (quantity*amount) as total" +
                            " FROM         NL_CONTACT INNER JOIN" +
                            " EXPENSE ON NL_CONTACT.contact_id = EXPENSE.fk_company_id INNER JOIN" +
                            " MAIN_PROJECT ON EXPENSE.fk_main_project_id = MAIN_PROJECT.main_project_id" +
                            " WHERE     (expense_date = CONVERT(DATETIME, @datum, 104)) AND (expense.fk_cu_contact_id = @contact)";


            SqlParameter[] parameters = new SqlParameter[]
            {

                new SqlParameter("@datum", SqlDbType.VarChar),
                 new SqlParameter("@contact", SqlDbType.Int)
            };

            parameters[0].Value = date;
            parameters[1].Value = contact;

            // The DataSet comes from SQLHelper.ExecuteDataset with these two parameters.
            return SQLHelper.ExecuteDataset(strSql, parameters);

        }


        /// <summary>
        /// Deletes by primary key; an id that matches no row deletes nothing and raises no error
        /// here.
        /// </summary>
        public static void DeleteExpense(string id)
        {

            string strSql = "delete from Expense where expense_id=@id";

            SqlParameter[] parameters = new SqlParameter[]
            {

                new SqlParameter("@id", SqlDbType.Int)

            };

            parameters[0].Value = id;

            SQLHelper.ExecuteNonQuery(strSql, parameters);

        }

        #region Fields

        /// <summary>
        /// These backing fields are filled only by the constructor or the property setters.
        /// </summary>
        double mAmount;
        int mQuantity;
        string mDescription;
        int mCustomerId;
        string mCompany;
        int mProjectId;
        string mProjectName;
        int mStatusId;
        int mProfitableId;
        int mCUContact_id;

        #endregion

    }



}
