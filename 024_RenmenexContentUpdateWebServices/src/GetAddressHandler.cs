/*
 * Answers a shop web-service request for a customer's stored address. Email and password are
 * checked through Helper.VerifyLogin, and a negative contact id is passed back as the result code.
 * A found OrderAddress is serialized to JSON. Whatever the outcome, the text may be wrapped in a
 * JSONP callback and is written with a JSON content type and an open CORS header.
 */
using Renmenex.ContentUpdate;
using Renmenex.Shop;
using System;
using System.Text;
using System.Text.RegularExpressions;
using System.Web;


namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    /// <summary>
    /// gets an address for a customer. nessesary params: email, password, adressType. if   
    /// successfull returns json encoded Renmenex.Shop.OrderAddress object. otherwise returns a number:
    /// -1  Exception catched, see DevLog in backend
    /// -2  parameters were not all set
    /// -3  the given email username does not exist
    /// -4  email and password were not a matching pair
    /// -5  address was not found
    /// </summary>
    public class GetAddressHandler : IHttpHandler
    {
        /// <summary>
        /// Accepts only dotted JavaScript identifiers such as "cb" or "app.onAddress", so the name
        /// echoed into the response holds only identifier characters and dots.
        /// </summary>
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
            string result;
            try
            {
                // Only absent (null) parameters lead to "-2". An empty email or password passes
                // this check, VerifyLogin then returns -1, and the client receives "-1".
                if (context.Request["email"] != null && context.Request["password"] != null)
                {
                    object retVal = GetAddress(context.Request["email"], context.Request["password"], Helper.ParseNullableInt(context.Request["addressType"]));
                    // Null means the login succeeded but OrderAddress.GetAddress found no address.
                    if (retVal == null)
                    {
                        result = "-5";
                    }
                    else if (retVal is OrderAddress)
                    {

                        System.Web.Script.Serialization.JavaScriptSerializer serializer = new System.Web.Script.Serialization.JavaScriptSerializer();
                        result = serializer.Serialize(retVal);
                    }
                    else
                    {
                        // Here retVal is the boxed negative code from VerifyLogin, so -4 becomes
                        // the text "-4", written raw rather than JSON-serialized.
                        result = retVal.ToString();
                    }
                }
                else
                {
                    DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.GetAddressHandler", "GetAddressHandler.cs", "web service call", "parameters were not all set");
                    result = "-2";
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.GetAddressHandler", "GetAddressHandler.cs", "web service call", ex.Message);
                result = "-1";
            }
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

        private object GetAddress(string email, string password, int? addressTyp)
        {
            int contactID = Helper.VerifyLogin(email, password);
            // Any negative id is an error code and is returned unchanged, so no address lookup
            // happens.
            if (contactID < 0) return contactID;
            return OrderAddress.GetAddress(contactID, addressTyp);
        }
    }
}
