/*
 * Passes the session order to OrderProcessing.DoOrder and returns its result string as JSON. That
 * order is built by the Start, AddAddress and AddProduct handlers. The result can be wrapped in a
 * JSONP callback. "-2" means there was no order in session, and "-1" means the call threw.
 */
using System;
using System.Web;
using System.Web.SessionState;
using System.Web.Script.Serialization;
using System.Text.RegularExpressions;
using Renmenex.Shop;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.WebServices.Public.Shop;

namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    public class ConfirmOrderSavingHandler : IHttpHandler, IRequiresSessionState
    {
        private static bool IsValidCallbackName(string callback)
        {
            // Same dotted-identifier rule as the other handlers; an invalid name leaves the reply
            // unwrapped.
            return Regex.IsMatch(callback, @"^[A-Za-z_$][A-Za-z0-9_$]*(\.[A-Za-z_$][A-Za-z0-9_$]*)*$");
        }
        public bool IsReusable
        {
            get
            {
                return false;
            }
        }

        public void ProcessRequest(HttpContext context)
        {
            // Remains "-2" when the session holds no order, because DoOrder is then never called.
            string returnValue = "-2";
            try
            {
                if (Helper.TemporarySaveOrderDtoInSession != null)
                {
                    // The session order is left in place here, so a repeated confirm call passes
                    // the same order to DoOrder again.
                    returnValue = OrderProcessing.DoOrder(Helper.TemporarySaveOrderDtoInSession);
                }
            }
            catch (Exception ex)
            {
                DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.ConfirmOrderSavingHandler", "ConfirmOrderSavingHandler.cs", "web service call", ex.Message);
                returnValue = "-1";
            }
            JavaScriptSerializer serializer2 = new JavaScriptSerializer();
            // Whatever string DoOrder returns is encoded as a JSON string, so a result of 42 is
            // written as "42" with quotes.
            returnValue = serializer2.Serialize(returnValue);

            string callback = context.Request["callback"];
            if (!String.IsNullOrEmpty(callback) && IsValidCallbackName(callback))
            {
                returnValue = callback + '(' + returnValue + ')';
            }

            context.Response.ContentType = "application/json";
            context.Response.ContentEncoding = System.Text.Encoding.UTF8;
            context.Response.AppendHeader("Access-Control-Allow-Origin", "*");
            context.Response.Write(returnValue);
        }
    }
}
