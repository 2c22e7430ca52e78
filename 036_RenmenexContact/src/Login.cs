/*
 * Static checks against NL_CONTACT, limited to contacts whose fk_contactstatus_id is 3. They test
 * whether a username matches a password or an email, and look up the contact id for a username and
 * password.
 */
using System;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    public class Login
    {
        public Login()
        { }
        public static bool checkUserLogin(string user, string pw)
        {
            bool erg = false;
            SqlParameter[] para = new SqlParameter[2];
            para[0] = new SqlParameter("@pw", System.Data.SqlDbType.NVarChar, 50);
            para[0].Value = pw;
            para[1] = new SqlParameter("@user", System.Data.SqlDbType.NVarChar, 150);
            para[1].Value = user;

            string anz = DB.ExecuteScalar("SELECT TOP 1 COUNT(contact_id) AS pass FROM NL_CONTACT WHERE (password = @pw) AND (username = @user) AND (fk_contactstatus_id = 3)", para);
            // The query returns a count, so any number of matching rows above zero counts as
            // success.
            erg = Convert.ToInt32(anz) > 0;
            return erg;
        }
        public static bool checkUserEmail(string user, string email)
        {
            bool erg = false;
            SqlParameter[] para = new SqlParameter[2];
            para[0] = new SqlParameter("@email", email ?? "");
            para[1] = new SqlParameter("@user", user ?? "");

            // Null arguments are sent as empty strings instead of failing parameter creation.
            string anz = DB.ExecuteScalar("SELECT TOP 1 COUNT(contact_id) AS pass FROM NL_CONTACT WHERE (email = @email) AND (username = @user) AND (fk_contactstatus_id = 3)", para);
            erg = Convert.ToInt32(anz) > 0;
            return erg;
        }

        public static string getContactID(string user, string pw)
        {
            SqlParameter[] para = new SqlParameter[2];
            para[0] = new SqlParameter("@pw", pw ?? "");
            para[1] = new SqlParameter("@user", user ?? "");

            // With several matches TOP 1 picks one row, and there is no ORDER BY to fix which one.
            return DB.ExecuteScalar("SELECT TOP 1 contact_id AS cid FROM NL_CONTACT WHERE (password = @pw) AND (username = @user) AND (fk_contactstatus_id = 3)", para);
        }
    }
}
