/*
 * Provides static helpers that build a command, pass it to a new Service and return that service's
 * content properties or object access role, and that decode encoded email tokens inside text.
 * DecryptBody finds each distinct token with MatchEncryptEmail and swaps it for the output of
 * DecryptEmail.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using Renmenex.ContentProperty.Render.Domain;

namespace Renmenex.ContentProperty.Render
{
    public class ContentUtility
    {
        public static ContentProperties CreateContentProperties(int clientId, int objParentId, int objId, int languageId)
        {
            Service service= new Service();
            // ContactId is fixed at 0 here, unlike GetObjAccessRole, which passes the caller's
            // contact id.
            var cmd = new GetContentObjValueCommand() { ClientId = clientId,ObjParentId=objParentId,ObjId=objId,LanguageId=languageId,ContactId=0 };
            return service.GetContentProperties(cmd);
        }

        public static ObjAccessRoleDto GetObjAccessRole(int clientId, int objId,int contactId)
        {
            Service service = new Service();
            var cmd = new GetObjAccessRoleCommand() { ClientId = clientId, ObjId = objId,ContactId=contactId };
            return service.GetObjAccessRole(cmd);
        }

        public static string DecryptBody(string emailBody)
        {
            var emails= MatchEncryptEmail(emailBody);
            foreach (string email in emails)
            {
                emailBody = emailBody.Replace(email, DecryptEmail(email));
            }
            return emailBody;
        }
        private static string DecryptEmail(string encryptEmail)
        {
            var emails = MatchEncryptEmail(encryptEmail);
            if (emails.Count > 0)
            {
                if (emails.Count == 1)
                {
                    encryptEmail = emails[0];
                }
                else
                {
                    // When the input holds several tokens, they are joined with ";" and the
                    // trailing separator is trimmed, so all of them are decoded together as one
                    // string.
                    encryptEmail = string.Empty;
                    foreach (string email in emails)
                    {
                        encryptEmail += email + ";";
                    }
                    encryptEmail = encryptEmail.Trim(";".ToCharArray());
                }
            }
            // Text without "L_" is returned as it is.
            if (encryptEmail.IndexOf("L_") < 0)
                return encryptEmail;
            else
            {
                var result = string.Empty;
                result = encryptEmail.Replace("L_", "");
                result = result.Replace("__", ".");
                result = result.Replace("--", "@");
                var charArray = result.ToCharArray();
                Array.Reverse(charArray);
                result = new string(charArray);
                return result;
            }
        }

        private static List<string> MatchEncryptEmail(string content)
        {
            List<string> emails = new List<string>();
            Regex reg = new Regex(@"L_[\d\w_-]+--[\d\w_-]+");
            foreach (Match match in reg.Matches(content))
                if (!emails.Contains(match.Value))
                    emails.Add(match.Value);
            return emails;
        }
    }
}
