using System;
using System.Data.SqlClient;
using Renmenex.Utility;


namespace Renmenex.Contact
{
	public class Address
	{
          //This Mehtod chekc if there is a mail double in contact db
        public Boolean checkSetCode(string Email)
        {
            int count = 0;
            bool returnValue = false;

            SqlParameter[] Params = new SqlParameter[1];
            Params[0] = new SqlParameter("@Email", Email);

            string sql = "SELECT code FROM NL_CONTACT WHERE (email = @Email AND fk_contactstatus_id < 11)";

            SqlDataReader r = DB.ExecuteReader(sql, Params);

           
            // Rows are counted one at a time because only the count is needed, not the code
            // values.
            while (r.Read())
            {
                count += 1;
            }

            if (count != 1)
            {
                returnValue = true;
            }

            r.Close();



            return returnValue;
        }

        /// <summary>
        /// Defaults to "1" when no active public form has this id.
        /// </summary>
        public static string GetOptInMode(int Form)
        {
            string returnValue = "1";

            SqlParameter[] Params = new SqlParameter[1];
            Params[0] = new SqlParameter("@Form", Form);

            // The form must be active and public; TOP (1) takes a single row even if several
            // match.
            string sql = "SELECT TOP (1) optIn FROM NL_FORM WHERE (form_id = @Form) AND (status = 1) AND (publicForm = 1)";

            SqlDataReader r = DB.ExecuteReader(sql, Params);


            if (r.Read())
            {
                returnValue = r["optIn"].ToString();
            
            }

            r.Close();



            return returnValue;
        }
    }
}
