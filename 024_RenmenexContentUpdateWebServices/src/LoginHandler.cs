/*
 * Logs a shop customer in from email and password and answers with the contact id and contact
 * code, or with a numeric error code. Every outcome goes through JavaScriptSerializer before the
 * optional JSONP wrapping, so success is a JSON object and failures are JSON values.
 */
using Renmenex.Contact;
using Renmenex.ContentUpdate;
using Renmenex.Shop;
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;


namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    /// <summary>
    /// logs in a shop customer and returns LoginDTO object (contact id and contact code)
    /// </summary>
    public class LoginHandler : IHttpHandler
    {
        private static readonly Regex CallbackNamePattern = new Regex(@"^[A-Za-z_$][\w$]*(\.[A-Za-z_$][\w$]*)*$", RegexOptions.CultureInvariant);

        #region IHttpHandler Members

        public bool IsReusable
        {
            get
            {
                return false;
            }
        }

        public void ProcessRequest(HttpContext context)
        {
            // Typed as object because it holds an error string, a boxed int code or a LoginDTO,
            // and later the serialized text.
            object result;
            try
            {
                if (context.Request["email"] != null && context.Request["password"] != null)
                {
                    result = LoginAndGetCategory(context.Request["email"], context.Request["password"]);
                }
                else
                {
                    // Because "-2" and "-1" are strings, they serialize quoted as "\"-2\"",
                    // whereas VerifyLogin codes such as -4 serialize as the bare number -4.
                    result = "-2";
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop_Login", "Shop_Login.cs", "web service call", ex.Message);
                result = "-1";
            }
            System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
            result = serializer.Serialize(result);
            string callback = context.Request["callback"];
            if (!string.IsNullOrEmpty(callback) && CallbackNamePattern.IsMatch(callback))
            {
                result = "/**/" + callback + "(" + result + ")";
            }
            context.Response.ContentType = "application/json";
            context.Response.ContentEncoding = Encoding.UTF8;
            context.Response.AppendHeader("Access-Control-Allow-Origin", "*");
            context.Response.Write(result);
        }

        #endregion

        private object LoginAndGetCategory(string email, string password)
        {
            int contactID = Helper.VerifyLogin(email, password);
            // Negative ids are returned unchanged, so a Contact is only loaded for a verified id.
            if (contactID < 0) return contactID;

            LoginDTO loginInfo = new LoginDTO();
            loginInfo.ContactId = contactID;
            // The Contact constructor takes the id as a string, and its Code fills ContactCode.
            Renmenex.Contact.Contact contact = new Renmenex.Contact.Contact(contactID.ToString());
            loginInfo.ContactCode = contact.Code;
            return loginInfo;
        }

    }
}
