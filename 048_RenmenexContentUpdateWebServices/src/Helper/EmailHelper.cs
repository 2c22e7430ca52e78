/*
 * Builds and sends the HTML activation or password-reset email for a secure-pages account. Sender
 * and texts come from a content object loaded by the name securemail_common in the requested
 * language. The link base comes from CONT settings, and the finished link replaces the [url]
 * placeholder in the body. Validation and ResetPassword are thin entry points that fix the mail
 * type and fill the arguments BuildEmail needs.
 */
namespace Renmenex.ContentUpdate.WebServices.SecurePagesLogin.Helper
{
    using System;
    using Renmenex.MessageHandler;
    public class EmailHelper
    {
        public enum MailType
        {
            /// <summary>
            /// Numbering starts at 1, so ResetPassword is 2.
            /// </summary>
            Validation=1,
            ResetPassword,
        }

        public static void Validation(int languageCode, String username, String hash)
        {
            // Activation mail passes no nameOnly, form id or noscript flag, so its link carries
            // the recipient address as username.
            EmailHelper.BuildEmail(EmailHelper.MailType.Validation, languageCode, username, hash, "", 0, false);
        }

        public static void ResetPassword(int languageCode, String username, String hash, string nameOnly, int formDefId, bool noscript)
        {
            EmailHelper.BuildEmail(EmailHelper.MailType.ResetPassword, languageCode, username, hash, nameOnly, formDefId, noscript);
        }

        public static void BuildEmail(EmailHelper.MailType type, int languageCode, String username, String hash, string nameOnly, int formDefId, bool noscript)
        {
            var obj = new Obj
            {
                LanguageCode = languageCode
            };

            obj.LoadByName("securemail_common");
            obj.IsMail = true;

            string sender = obj.Fields["sender"].Properties["Value"].Value;
            string senderalias = obj.Fields["senderalias"].Properties["Value"].Value;
            string subject = type == EmailHelper.MailType.ResetPassword ? obj.Fields["subject_reset_pwd"].Plaintext : obj.Fields["subject_activate"].Plaintext;
            string body = type == EmailHelper.MailType.ResetPassword ? obj.Fields["body_reset_pwd"].Plaintext : obj.Fields["body_activate"].Plaintext;

            // Reset links are configured per form by appending the form id to the key; for
            // example, form 12 reads SecurePagesLogin_ResetPwdURL_12. Activation uses one shared
            // URL.
            var url = type == MailType.ResetPassword ? SettingHelper.GetSetting("CONT", "SecurePagesLogin_ResetPwdURL_" + formDefId) : SettingHelper.GetSetting("CONT", "SecurePagesLogin_ActivateURL");

            // nameOnly takes precedence over the recipient address when it is non-empty. For
            // example, base page.aspx, nameOnly user1 and hash abc give
            // page.aspx?username=user1&hash=abc.
            url = string.Format("{0}?username={1}&hash={2}", url, nameOnly != "" ? nameOnly : username, hash);

            if (type == EmailHelper.MailType.ResetPassword)
            {
                if (noscript)
                {
                    // The replacement runs over the whole URL after the query is appended. For
                    // example, page.aspx?username=... becomes
                    // page_noscript.aspx?username=...&LoginTodo=2.
                    url = url.Replace(".aspx", "_noscript.aspx") + "&LoginTodo=2";
                }
            }

            if (type == EmailHelper.MailType.Validation)
            {
                url += "&action=activate";
            }
            var mail = new SendMessage
            {
                HTML = true,
                Sender = sender,
                SenderAlias = senderalias,
                Subject = subject,
                Body = body.Replace("[url]", url),
                Recipient = username
            };
            mail.Send();
        }
    }
}
