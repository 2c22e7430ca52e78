/*
 * Wraps each account operation of the secure-pages login in one stored-procedure call through
 * Dapper. Each call opens a new SqlConnection from the "DSN" app setting and disposes it on
 * return. Results are read in one of two ways: as a scalar taken with First or FirstOrDefault, or
 * as a dynamic row cast to a dictionary whose named columns are parsed into out parameters.
 * Register also reuses its open connection to link the new contact to category topics once the
 * procedure reports both ids. GenCode produces the random codes the web service stores and mails
 * as activation and reset hashes. No state is shared between methods.
 */
namespace Renmenex.ContentUpdate.WebServices.SecurePagesLogin.DataAccess
{
    using Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Model;
    using Dapper;
    using Helper;
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using System.Linq;
    using System.Security.Cryptography;
    using System.Text;
    using System.Web;

    public class DataService
    {
        /// <summary>
        /// The user counts as existing when the procedure's first scalar is positive. First throws
        /// when no row comes back, so an empty result surfaces as an exception rather than false.
        /// </summary>
        public static bool UserExists(string username, int formDefId)
        {
            using (var conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
            {
                var result = conn.Query<int>("udsp_CONT_SecurePages_UserExists",
                    new {Email = username, FormDefId = formDefId},
                    commandType: CommandType.StoredProcedure).First();
                return (result > 0);
            }
        }

        /// <summary>
        /// Sends both the encrypted password and its plain alternative to the procedure, which
        /// decides success. The out values start as 0 and the given username, so callers still get
        /// values when no row comes back.
        /// </summary>
        public static bool Login(string username, string pwd, string alternativePwd, string clientIp, int formDefId, out int contactId, out string userEmail)
        {
            bool success = false;
            contactId = 0;
            userEmail = username;
            using (var conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
            {
                var r = (IDictionary<string, object>)conn.Query("udsp_CONT_SecurePages_Login",
                    new { Email = username, password = pwd, alternativepWord = alternativePwd, IP = clientIp, FormDefId = formDefId },
                    commandType: CommandType.StoredProcedure).FirstOrDefault();
                // No row means a failed login; contactId stays 0 and userEmail keeps the username.
                if (r == null) return success;
                // TryParse leaves 0 or false for anything unparsable. A DBNull column renders as
                // an empty string, so it degrades to a failed login with contact id 0.
                int.TryParse(r["LoginContactId"].ToString(), out contactId);
                bool.TryParse(r["LoginSuccess"].ToString(), out success);
                // A NULL email becomes an empty string here, replacing the username default.
                userEmail = r["UserEmail"] is DBNull ? "" : r["UserEmail"].ToString();
            }
            return success;
        }

        /// <summary>
        /// Returns the procedure's RegisterStatus code and reports the new login row id through
        /// loginDataId. All values stay 0 when no row is returned.
        /// </summary>
        public static int Register(int salutationId, string username, string pwd, string name, string vorName, string categoryTopicId, int formDefId, string hash, DateTime dateExpire, out int loginDataId)
        {
            loginDataId = 0;
            int contactId = 0;
            int registerResult = 0;
            using (var conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
            {
                var r = (IDictionary<string, object>)conn.Query("udsp_CONT_SecurePages_Register",
                    new
                        {
                            SalutationId = salutationId,
                            Email = username,
                            Password = pwd,
                            Name = name,
                            Vorname = vorName,
                            Hash = hash,
                            DateExpire = dateExpire,
                            FormId = formDefId
                        },
                    commandType: CommandType.StoredProcedure).FirstOrDefault();

                if (r != null)
                {
                    int.TryParse(r["CONT_Data_ContactLoginId"].ToString(), out loginDataId);
                    int.TryParse(r["RegisterStatus"].ToString(), out registerResult);
                    int.TryParse(r["ContactId"].ToString(), out contactId);

                    // Topics are linked only when both the login row and the contact exist,
                    // because each link needs the contact id.
                    if (loginDataId > 0 && contactId > 0)
                    {
                        // categoryTopicId is a comma list. For example, "3,,x,7" splits into "3",
                        // "x" and "7" because the empty entry is dropped; "x" then fails TryParse
                        // and is skipped, so only topics 3 and 7 are saved.
                        var categoryTopics = categoryTopicId.Split(",".ToCharArray(), StringSplitOptions.RemoveEmptyEntries);
                        foreach (var c in categoryTopics)
                        {
                            var topicId = 0;
                            if (int.TryParse(c, out topicId))
                            {
                                // One call per topic on the connection already opened for the
                                // registration. The @checked name is C# verbatim-identifier syntax
                                // and sends a parameter named checked.
                                conn.Execute("NL_SaveContactCategoryTopic", new { fk_categories_topics_id = topicId, fk_contact_id = contactId, @checked = true },
                                     commandType: CommandType.StoredProcedure);
                            }
                        }
                    }
                }
            }
            return registerResult;
        }

        /// <summary>
        /// Returns the procedure's scalar unchanged; the web service treats a positive value as the
        /// activated contact id. First throws on an empty result.
        /// </summary>
        public static int Activate(string username, string hashCode)
        {
            using (var conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
            {
                return conn.Query<int>("udsp_CONT_SecurePages_Activate",
                    new {Email = username, HashCode = hashCode},
                    commandType: CommandType.StoredProcedure).First();
            }
        }

        /// <summary>
        /// Any exception is reported as false, the same as a non-positive scalar or no row at all
        /// (FirstOrDefault gives 0).
        /// </summary>
        public static bool SavePassword(string username, string password, string hashCode)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
                {
                    var result = conn.Query<int>("udsp_CONT_SecurePages_SavePassword",
                        new { Email = username, Password = password, HashCode = hashCode },
                        commandType: CommandType.StoredProcedure).FirstOrDefault();
                    return result > 0;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Returns the stored username. An empty string comes back when the procedure returns no
        /// row, null or empty, or when it throws.
        /// </summary>
        public static string Getusername(int contactId, int formDefId, string contactCode)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
                {
                    var result = conn.Query<string>("udsp_CONT_SecurePages_GetUsername",
                        new { ContactId = contactId, FormDefId = formDefId, ContactCode = contactCode },
                        commandType: CommandType.StoredProcedure).FirstOrDefault();
                    if (!string.IsNullOrEmpty(result))
                    {
                        return result;
                    }
                }
            }
            catch (Exception)
            {
                return "";
            }
            return "";
        }
        

        /// <summary>
        /// Sends the new and old passwords in whatever form the caller passes. A positive scalar
        /// means saved; errors or no row give false.
        /// </summary>
        public static bool SavePasswordDirect(int contactId, int formDefId, string password, string passwordOld)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
                {
                    var result = conn.Query<int>("udsp_CONT_SecurePages_SavePassword_Direct",
                        new { ContactId = contactId, Password = password, FormId = formDefId, PasswordOld = passwordOld },
                        commandType: CommandType.StoredProcedure).FirstOrDefault();
                    return result > 0;
                }
            }
            catch (Exception)
            {
                return false;
            }
        }

        /// <summary>
        /// Stores a reset hash with its expiry and returns the procedure's RequestResult flag.
        /// userEmail is first set to the username, then replaced by the Email column.
        /// </summary>
        public static bool RequestPassword(string username, string hashCode, int formDefId, DateTime expireDate, out string userEmail)
        {
            using (var conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
            {
                userEmail = username;
                var r = (IDictionary<string, object>)conn.Query("udsp_CONT_SecurePages_RequestPassword",
                    new { Email = username, HashCode = hashCode, DateExpire = expireDate, FormId = formDefId },
                    commandType: CommandType.StoredProcedure).First();
                // Boolean.Parse throws unless the column renders as true or false, ignoring case.
                // First throws on no row. Both failures propagate to the caller.
                userEmail = r["Email"].ToString();
                return Boolean.Parse(r["RequestResult"].ToString());
            }
        }

        /// <summary>
        /// True when the procedure's first scalar is positive for this username and hash pair.
        /// </summary>
        public static bool ValidateRequest(string username, string hashCode)
        {
            using (SqlConnection conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
            {
                var result = conn.Query<int>("udsp_CONT_SecurePages_ValidateRequest",
                    new { Email = username, HashCode = hashCode },
                    commandType: CommandType.StoredProcedure).First();
                return result > 0;
            }
        }

        /// <summary>
        /// Builds a lowercase alphanumeric code by drawing each character from the 36-character
        /// alphabet through NextRandom. For example, a length draw of 2 gives a 12-character code.
        /// </summary>
        public static string GenCode()
        {
            string vcode = "";
            var strRandom = "abcdefghijklnmopqrstuvwxyz0123456789";
            using (var random = new RNGCryptoServiceProvider())
            {
                // NextRandom(random, 4) yields 0 to 3, so the code is 10 to 13 characters long.
                var nlength = 10 + NextRandom(random, 4);
                for (var i = 0; i < nlength; i++)
                {
                    vcode += strRandom.Substring(NextRandom(random, strRandom.Length), 1);
                }
            }
            return vcode;
        }

        /// <summary>
        /// Reads four random bytes as an unsigned 32-bit value and takes it modulo maxValue, giving
        /// 0 to maxValue-1. For example, 4000000001 with maxValue 36 gives 5. maxValue must be
        /// positive, because zero throws DivideByZeroException.
        /// </summary>
        private static int NextRandom(RandomNumberGenerator random, int maxValue)
        {
            var buffer = new byte[4];
            random.GetBytes(buffer);
            return (int)(BitConverter.ToUInt32(buffer, 0) % (uint)maxValue);
        }

        /// <summary>
        /// Maps the first row onto PasswordRule by column name. Returns null both when no row comes
        /// back and when any exception occurs, so callers cannot tell the two apart.
        /// </summary>
        public static PasswordRule GetPasswordRule(int formId, string username, int languageId)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
                {
                    return conn.Query<PasswordRule>("udsp_FORM_Get_PasswordRule",
                        new { FormId = formId, UserName = username, LanguageId = languageId },
                        commandType: CommandType.StoredProcedure).FirstOrDefault();
                }
            }
            catch (Exception)
            {

            }
            return null; 
        }

        /// <summary>
        /// Executes the lock procedure with the username and form id without reading a result;
        /// database exceptions propagate to the caller.
        /// </summary>
        public static void LockUser(string username, int formDefId)
        {
            using (var conn = new SqlConnection(SettingHelper.GetAppSetting("DSN")))
            {
                conn.Execute("udsp_CONT_Lock_LoginUser", new {UserName = username, FormId = formDefId},
                    commandType: CommandType.StoredProcedure);
            }
        }
    }
}
