/*
 * Exposes the secure-pages account flows as ASMX methods callable from script, each returning a
 * hand-formatted JSON string. Most methods first check the referrer host against an allow list and
 * return an empty string when the check fails; GetPasswordRule skips this check. Passwords are
 * encrypted with the shared key from CONT settings before they reach DataService, while
 * ValidatePassword checks the plain password against the form's PasswordRule. Registration and
 * password requests generate a hash with DataService.GenCode and store it with an expiry of
 * SecurePagesLogin_ActivationExpire hours. Activate, ValidateRequest and SavePassword later
 * receive that hash back.
 */
namespace Renmenex.ContentUpdate.WebServices.SecurePagesLogin
{
    using DataAccess;
    using Helper;
    using Model;
    using Newtonsoft.Json;
    using System;
    using System.Diagnostics;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Web.Script.Services;
    using System.Web.Services;

    [System.Web.Script.Services.ScriptService]
    public class UserAccount : System.Web.Services.WebService
    {
        /// <summary>
        /// check whether exist ?
        /// </summary>
        /// <param name="username"></param>
        /// <param name="formDefId"></param>
        /// <returns></returns>
        [ScriptMethod] [WebMethod]
        public string CheckUserExists(string username, int formDefId)
        {
            if (!IsValidRequest())
            {
                return "";
            }
            var result = DataService.UserExists(username, formDefId);
            // Produces {"result": true} or {"result": false} in lowercase JSON form.
            return string.Format("{{\"result\": {0}}}", result.ToString().ToLower());
        }

        [ScriptMethod]
        [WebMethod]
        public string Register(int salutationId, string username, string pwd, string name, string vorName, string categoryTopicId, int formDefId, int dimensionId)
        {
            if (!IsValidRequest())
            {
                return "";
            }
            int expireDays = 0;
            int dataId = 0;
            int registerResult = 0;
            // The hash is generated before validation and is discarded when the password fails the
            // rule.
            string hash = DataService.GenCode();

            // The value is used as hours and defaults to 48 when the setting is missing. A stored
            // non-numeric value parses to 0, so the link expires at once.
            int.TryParse(SettingHelper.GetSetting("CONT", "SecurePagesLogin_ActivationExpire", "48"), out expireDays);

            string message = "";
            // On failure nothing is stored or mailed, and the response carries dataId 0 and result
            // 0. The rule message is returned whether or not validation passed.
            bool valid = ValidatePassword(formDefId, pwd, username, 0, out message);
            if (valid)
            {
                pwd = Renmenex.Utility.CUSecurity.__Encrypt(pwd, SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));
                registerResult = DataService.Register(salutationId, username, pwd, name, vorName, categoryTopicId, formDefId, hash, DateTime.Now.AddHours(expireDays), out dataId);
                // The activation mail is sent whatever registerResult is, using language 0.
                EmailHelper.Validation(0, username, hash);
            }

            return string.Format("{{\"loginContactId\":{0},\"result\":{1}, \"message\": \"{2}\" }}", dataId, registerResult, message);
        }

        [ScriptMethod]
        [WebMethod]
        public string Activate(string username, string hashCode)
        {
            if (!IsValidRequest())
            {
                return "";
            }
            var result = DataService.Activate(username, hashCode);
            var url = SettingHelper.GetSetting("CONT", "SecurePagesLogin_DefaultURL");

            // A positive procedure value is reported as loginContactId with result true.
            return string.Format("{{\"loginContactId\": {0}, \"result\": {1}, \"url\":\"{2}\" }}", result, (result > 0 ? "true" : "false"), url);
        }

        [ScriptMethod]
        [WebMethod]
        public string Login(string username, string password, int formDefId, int languageId)
        {
            if (!IsValidRequest())
            {
                return "";
            }
            // The rule carries the user's failed-login count, so it reflects the state before this
            // attempt.
            var rule = DataService.GetPasswordRule(formDefId, username, languageId);
            var url = SettingHelper.GetSetting("CONT", "SecurePagesLogin_DefaultURL");
            int loginContactId = 0;
            bool success = false;
            bool lockedUser = false;
            string errorMessage = "";
            string resetPwdUrl = "";
            string emailString = "";

            // Without a rule, no login is attempted.
            if (rule == null)
            {
                return string.Format("{{\"result\": false, message: \"no rule can load for form: {0}\" }}", formDefId);
            }

            // Once FailedCount reaches FailedAllow, the password is not checked: the account is
            // locked and the lock message is returned.
            if (!rule.IsAllowLogin())
            {
                errorMessage = rule.LockMessage;
                lockedUser = true;
                DataService.LockUser(username, formDefId);
            }
            else
            {
                var plainPassword = password;
                password = Renmenex.Utility.CUSecurity.__Encrypt(password, SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));
                // Both the encrypted and the plain password go to the procedure, together with the
                // client IP.
                success = DataService.Login(username, password, plainPassword, HttpContext.Current.Request.UserHostAddress, formDefId, out loginContactId, out emailString);
                errorMessage = "";
                if (success)
                {
                    // 检查password 是否 过期
                    if (rule.IsPasswordExpired() || rule.IsAboutToExpired())
                    {
                        errorMessage = rule.ExpireMessage;
                        var hash = DataService.GenCode();
                        int expireDays = 0;

                        int.TryParse(SettingHelper.GetSetting("CONT", "SecurePagesLogin_ActivationExpire", "48"), out expireDays);
                        // emailString is replaced here by the Email column that the request
                        // procedure returns.
                        DataService.RequestPassword(username, hash, formDefId, DateTime.Now.AddHours(expireDays), out emailString);
                        resetPwdUrl = SettingHelper.GetSetting("CONT", "SecurePagesLogin_ActivateURL");
                        // For example, base act.aspx, user u, hash h and form 5 give
                        // act.aspx?action=resetpwd&username=u&hash=h&formDefId=5.
                        resetPwdUrl = string.Format("{0}?action=resetpwd&username={1}&hash={2}&formDefId={3}", resetPwdUrl, username, hash, formDefId);
                    }
                }
            }

            // The expiry flags come from the rule as loaded, so they are reported even for failed
            // or locked logins.
            return string.Format("{{\"loginContactId\":{0},\"result\":{1}, \"url\":\"{2}\", \"message\": \"{3}\", \"passwordExpired\":{4}, \"urlReset\":\"{5}\", \"email\":\"{6}\", \"aboutToExipre\": {7}, \"expireInDays\": {8}, \"accountLocked\": {9}}}",
                   loginContactId, success.ToString().ToLower(), url, errorMessage, rule.IsPasswordExpired().ToString().ToLower(), resetPwdUrl, emailString, rule.IsAboutToExpired().ToString().ToLower(), rule.PasswordExpiredInDays, lockedUser.ToString().ToLower());

        }

        [ScriptMethod]
        [WebMethod]
        public string RequestPasswordNoScript(string username, int formDefId, int languageId)
        {
            // The noscript variant switches the mailed link to the _noscript page.
            return HelperRequestPassword(username, formDefId, languageId, true);
        }

        [ScriptMethod]
        [WebMethod]
        public string RequestPassword(string username, int formDefId, int languageId)
        {
            return HelperRequestPassword(username, formDefId, languageId, false);
        }

        public string HelperRequestPassword(string username, int formDefId, int languageId, bool noscript)
        {
            if (!IsValidRequest())
            {
                return "";
            }
            var rule = DataService.GetPasswordRule(formDefId, username, languageId);

            var message = "";
            var result = false;

            // A locked account gets the lock message and result false, and no hash is created.
            if (!rule.IsAllowLogin())
            {
                message = rule.LockMessage;
            }
            else
            {
                var hash = DataService.GenCode();
                int expireDays = 0;

                int.TryParse(SettingHelper.GetSetting("CONT", "SecurePagesLogin_ActivationExpire", "48"), out expireDays);
                string userEmail = "";
                // When the procedure rejects the request, result stays false with an empty
                // message.
                if (DataService.RequestPassword(username, hash, formDefId, DateTime.Now.AddHours(expireDays), out userEmail))
                {
                    try
                    {
                        message = "";
                        // The mail goes to the address the procedure returned, while the link
                        // carries the username as entered.
                        EmailHelper.ResetPassword(0, userEmail, hash, username, formDefId, noscript);
                    }
                    catch (Exception ex)
                    {
                        // A mail failure is logged and appended to the message, but result is
                        // still true because the hash was already stored.
                        Trace.TraceError(ex.ToString());
                        message = message + " <br/>Email sending error";
                    }
                    result = true;
                }
            }

            return string.Format("{{\"result\": {0}, \"message\": \"{1}\"}}", result.ToString().ToLower(), message);
        }

        [ScriptMethod]
        [WebMethod]
        public string SavePassword(string username, string password, string hashCode, int formDefId, int dimensionId)
        {
            if (!IsValidRequest())
            {
                return "";
            }

            // check whether valid password first?
            string message = "";
            // The rule message comes back even when validation passes.
            bool valid = ValidatePassword(formDefId, password, username, 0, out message);

            password = Renmenex.Utility.CUSecurity.__Encrypt(password, SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));

            var url = SettingHelper.GetSetting("CONT", "SecurePagesLogin_DefaultURL");

            if (valid)
            {
                // The hash from the reset link is passed along with the new password; a failed
                // save keeps the rule message.
                valid = DataService.SavePassword(username, password, hashCode);
            }

            return string.Format("{{\"result\": {0}, \"url\": \"{1}\", \"message\": \"{2}\"}}", valid.ToString().ToLower(), url, message);
        }

        [ScriptMethod]
        [WebMethod]
        public string SavePasswordDirect(int contactId, int formDefId, string password, string contactCode, string passwordOld)
        {
            if (!IsValidRequest())
            {
                return "";
            }
            // check whether valid password first?
            string message = "";
            // The username is looked up first because the rule and history check take it. An empty
            // string is used when the lookup fails.
            var username = DataService.Getusername(contactId, formDefId, contactCode);
            bool valid = ValidatePassword(formDefId, password, username, 0, out message);

            var landingPage = SettingHelper.GetSetting("CONT", "SecurePagesLogin_LandingPage");
            bool saveResult = false;
            password = Renmenex.Utility.CUSecurity.__Encrypt(password, SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));
            // The old password is encrypted with the same shared key as the new one before both
            // are sent.
            passwordOld = Renmenex.Utility.CUSecurity.__Encrypt(passwordOld, SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));

            if (valid)
            {
                saveResult = DataService.SavePasswordDirect(contactId, formDefId, password, passwordOld);
            }

            // validPassword reports the rule check on its own, while result is true only if the
            // save also succeeded.
            return string.Format("{{\"result\": {3}, \"validPassword\": {0}, \"message\": \"{1}\", \"url\": \"{2}\"}}", valid.ToString().ToLower(), message, landingPage, saveResult.ToString().ToLower());
        }

        [ScriptMethod]
        [WebMethod]
        public string ValidateRequest(string username, string hashCode)
        {
            if (!IsValidRequest())
            {
                return "";
            }
            var result = DataService.ValidateRequest(username, hashCode);
            return string.Format("{{\"result\":{0}}}", result.ToString().ToLower());
        }

        /// <summary> 
        /// get login user's password rule  
        /// </summary>  
        /// <returns></returns>  null means no rule has defined 
        [ScriptMethod]
        [WebMethod]
        public string GetPasswordRule(int formDefId, int languageId)
        {
            // Runs without the referrer check and with an empty username. A missing rule or a load
            // error serialises as null.
            var rule = DataService.GetPasswordRule(formDefId, "", languageId);
            return JsonConvert.SerializeObject(rule);
        }

        /// <summary>
        /// Requires a Referer header whose host equals one entry of SecurePagesLogin_AllowHost,
        /// ignoring case.
        /// </summary>
        public bool IsValidRequest()
        {
            // sender check
            var allowHostHash = SettingHelper.GetSetting("CONT", "SecurePagesLogin_AllowHost");
            var request = HttpContext.Current.Request;
            if (request.UrlReferrer == null)
            {
                return false;
            }
            string[] allowedHosts = Regex.Split(allowHostHash, @"[^A-Za-z0-9.\-]+");
            return Array.Exists(allowedHosts, h => string.Equals(h, request.UrlReferrer.Host, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>
        /// validation password
        /// </summary>
        /// <param name="formId"></param>
        /// <param name="password"></param>
        /// <param name="username"></param>
        /// <param name="languageId"></param>
        /// <param name="ErrorMessage"></param>
        /// <returns></returns>
        public static bool ValidatePassword(int formId, string password, string username, int languageId, out string ErrorMessage)
        {
            // Starts valid and lets each enabled check clear the flag, so every failing check
            // applies and none can restore validity. With no rule, the password passes and the
            // message is "No rule defined".
            var rule = DataService.GetPasswordRule(formId, username, languageId);

            bool valid = true;
            ErrorMessage = "No rule defined";
            // The encrypted form is used only for the history lookup.
            string ePwd = Renmenex.Utility.CUSecurity.__Encrypt(password, SettingHelper.GetSetting("CONT", "SecurePagesLogin_SharedKey"));
            if (rule != null)
            {            
                if (!string.IsNullOrEmpty(rule.Message))
                {
                    ErrorMessage = rule.Message;
                }
                // Length must be at least Length and strictly below MaxLength. For example, Length
                // 8 and MaxLength 20 accept 8 to 19 characters, and MaxLength 0 rejects every
                // password.
                if (password.Length < rule.Length || password.Length >= rule.MaxLength)
                {
                    valid = false;
                }
                if (rule.Number)
                {
                    valid = Regex.IsMatch(password, "[0-9]+") ? valid : false;
                }
                if (rule.Char)
                {
                    // Char requires at least one lowercase letter.
                    valid = Regex.IsMatch(password, "[a-z]+") ? valid : false;
                }
                if (rule.UpperLowerCase)
                {                    
                    // UpperLowerCase requires at least one letter of each case.
                    valid = Regex.IsMatch(password, "[A-Z]+") && Regex.IsMatch(password, "[a-z]+")  ? valid : false;
                }
                if (rule.SpecialChar)
                {
                    valid = Regex.IsMatch(password, @"[\]\[?/<~#`!@$%^&*()+=}|:\"";\',\._\->{]+") ? valid : false;
                }
                if (rule.HistoryCheck > 0)
                {
                    if (String.IsNullOrEmpty(rule.HistoryPasswords))
                    {
                        rule.HistoryPasswords = "";
                    }
                    // History is a text search: the password fails if its encrypted form appears
                    // anywhere in HistoryPasswords, ignoring case.
                    valid = rule.HistoryPasswords.IndexOf(ePwd, StringComparison.InvariantCultureIgnoreCase) >= 0 ? false : valid;
                }
            }
            return valid;
        }
    }
}
