/*
 * Hands out the next shop order number over HTTP. ProcessRequest calls GetNewOrderNumber, which
 * advances a persisted counter, and returns the number as a JSON string. The string is wrapped in
 * a JSONP callback when the request carries a valid callback name. Any exception is logged and
 * reported as "-1".
 */
using System;
using System.Web;
using Renmenex.Shop;
using System.Globalization;
using System.Text.RegularExpressions;
using Renmenex.ContentUpdate;
using System.Web.Script.Serialization;
namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
	public class GetNewOrderNumberHandler : IHttpHandler
    {
		/// <summary>
		/// Indicates whether another IHttpHandler instance can use the current instance. 
		/// </summary>
		public bool IsReusable
		{
			get { return false; }
		}

		public void ProcessRequest(HttpContext context)
        {
            // get new order number
            string newOrderNr;
            try
            {
                // Invariant culture keeps the number free of grouping separators, so 12345 is
                // written as "12345" whatever the server culture is.
                newOrderNr = GetNewOrderNumber().ToString(CultureInfo.InvariantCulture);
            }
            catch (Exception ex)
            {
                Renmenex.ContentUpdate.DevLog.Write(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.FullName, "GetNewOrderNumberHandler.cs", "web service call", ex.Message);
                // Errors are logged and turned into the sentinel "-1" instead of failing the
                // request, so callers must check for this value.
                newOrderNr = "-1";
            }
            
            // serialize the return value
            JavaScriptSerializer ser = new JavaScriptSerializer();
            // Serializing the string adds JSON quotes, so the body is "1041" in quotes, not a bare
            // number.
            newOrderNr = ser.Serialize(newOrderNr);

            // encapsulate in jsonp format
            string jsonpCallback = context.Request["callback"];
            if (!string.IsNullOrEmpty(jsonpCallback) && IsValidCallbackName(jsonpCallback))
            {
            	newOrderNr = context.Request["callback"] + "(" + newOrderNr + ")";
            }

            // response
            context.Response.ContentType = "application/json";
            context.Response.AppendHeader("Access-Control-Allow-Origin", "*");
            context.Response.Write(newOrderNr);
        }

        private static bool IsValidCallbackName(string name)
        {
            // Accepts only dotted JavaScript identifiers such as cb or jQuery17.done. Because \z
            // is used instead of $, a trailing newline is rejected as well.
            return Regex.IsMatch(name, @"^[A-Za-z_$][\w$]*(\.[A-Za-z_$][\w$]*)*\z");
        }

        private int GetNewOrderNumber()
        {
            // Get Max OrderID in the db
            int maxOrderID = Order.GetMaxOrderNumber();

            // Get next order number and set it
            int nextOrderNumber = PersistentIntegers.GetValue(PersistentIntegers.IntegerDefinition.ShopOrderNumberCounter);
            // The counter never falls behind the highest stored order. With a maximum of 1040 and
            // a counter of 1035, the new number is 1041, which is stored back as the counter and
            // returned.
            int newNextOrderNumber = ((maxOrderID > nextOrderNumber) ? maxOrderID : nextOrderNumber) + 1;
            PersistentIntegers.SetValue(PersistentIntegers.IntegerDefinition.ShopOrderNumberCounter, newNextOrderNumber);

            return newNextOrderNumber;
        }
	}
}
