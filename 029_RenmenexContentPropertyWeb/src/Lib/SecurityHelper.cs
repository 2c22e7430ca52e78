/*
 * Resolves the current contact id. When the intranet environment is running for the client, it
 * parses the session value under KEY-CONTACT-ID and returns 0 if that value is missing or not
 * numeric. Otherwise it returns Identity.ContactId.
 */
using Renmenex.ContentUpdate;
using System.Diagnostics.CodeAnalysis;
using System.Web;
using System.Web.Security;
using Renmenex.ContentProperty.Domain.Setting;

namespace Renmenex.ContentProperty.Web.Lib
{
    public class SecurityHelper
    {
        private const string KeyContactId = "KEY-CONTACT-ID";

        public static int GetContactId(int clientId = 0)
        {
            int result = 0;
            if (SettingHelper.IsIntranetEnvironmentRunning(clientId))
            {
                if (HttpContext.Current.Session[KeyContactId] != null)
                     int.TryParse(HttpContext.Current.Session[KeyContactId].ToString(), out result);
            }
            else
            {
                result = Identity.ContactId;
            }

            return result;
        }
    }
}
