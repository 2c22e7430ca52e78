/*
 * Returns an order's stored PDF path after checking an email and password and that the order
 * belongs to the logged-in contact. The result or a status code is written as a JSON string, with
 * no callback wrapping and no session use. The codes are: -2 for a missing parameter, -1 for an
 * exception, -5 for an owner mismatch or a null path, and -6 for an order id that parses to no
 * value. Any negative code from Helper.VerifyLogin is passed through unchanged.
 */
using System;
using System.Web;
using System.Web.Script.Serialization;
using Renmenex.Shop;
using Renmenex.ContentUpdate;
using Renmenex.Contact;

namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    public class GetPdfHandler : IHttpHandler
    {
        public bool IsReusable
        {
            get
            {
                return false;
            }
        }

        public void ProcessRequest(HttpContext context)
        {
            string returnValue = null;
            try
            {
                // All three parameters must be present. An empty string counts as present here and
                // is left to the later checks.
                if (context.Request["email"] != null && context.Request["password"] != null && context.Request["orderId"] != null)
                {
                    object result = GetPdfPath(context.Request["email"], context.Request["password"], Helper.ParseNullableInt(context.Request["orderId"]));
                    if (result == null)
                    {
                        returnValue = "-5";
                    }
                    else
                    {
                        // Both an int code and the path reach the client through ToString, so -6
                        // is written as the JSON string "-6".
                        returnValue = result.ToString();
                    }
                }
                else
                {
                    DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.GetPdfHandler", "GetPdfHandler.cs", "web service call", "parameters were not all set");
                    returnValue = "-2";
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.GetPdfHandler", "GetPdfHandler.cs", "web service call", ex.Message);
                returnValue = "-1";
            }
            JavaScriptSerializer serializer = new JavaScriptSerializer();
            returnValue = serializer.Serialize(returnValue);
            context.Response.ContentType = "application/json";
            context.Response.AppendHeader("Access-Control-Allow-Origin", "*");
            context.Response.ContentEncoding = System.Text.Encoding.UTF8;
            context.Response.Write(returnValue);
        }

        private object GetPdfPath(string email, string password, int? orderId)
        {
            if (!orderId.HasValue)
            {
                // Checked first, so VerifyLogin is not called when the id is unusable.
                return -6;
            }

            // A non-negative result is treated as the contact id and compared with the order's
            // ContactID.
            int loginCode = Helper.VerifyLogin(email, password);
            if (loginCode < 0)
            {
                return loginCode;
            }

            Order order = new Order(orderId.Value);
            if (order.ContactID != loginCode)
            {
                // Returning null makes the caller reply "-5", the same reply given when the
                // order's path is itself null.
                return null;
            }
            return order.PDFPath;
        }
    }
}
