/*
 * Runs one of two stored procedures for a single contact id or form id, passing it as an Int
 * parameter. The scalar result of DB.ExecuteScalarSP is discarded, so callers get no value back.
 */
using System.Data.SqlClient;
using System.Data;

namespace Renmenex.Contact
{
    public class ContactHashUtility
    {
        public static void Generate(int contactId)
        {
            SqlParameter[] parameters = new SqlParameter[] { new SqlParameter
							{
								ParameterName = "@ContactId",
								Value = contactId,
								SqlDbType = SqlDbType.Int
							} };

            DB.ExecuteScalarSP("udsp_CONT_Gen_PublicHash", parameters);
        }

        public static void GenerateForm(int formId)
        {
            SqlParameter[] parameters = new SqlParameter[] { new SqlParameter
							{
								ParameterName = "@formId",
								Value = formId,
								SqlDbType = SqlDbType.Int
							} };

            DB.ExecuteScalarSP("udsp_CONT_Gen_PublicHash_Form", parameters);
        }
    }
}
