using System;
using System.Web;
using Renmenex.Shop;
using Renmenex.ContentUpdate;
using System.Globalization;
using System.Web.Security;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    /// <summary>
    /// DTO class for Ws call
    /// </summary>
    class SetAddressDTO
    {
        public OrderAddress address { get; set; }
        public string email { get; set; }
        public string password { get; set; }
    }
    /// <summary>
    /// This Handler will either return
    /// -6: if the given address was not an address for this contact
    /// a negative login verification result: if the login failed
    /// -2: if the parameters were not all set
    /// -1: if an unknown error accoured
    /// 0: return by default if something succeeded
    /// which means that the given address was inserted 
    /// </summary>
    public class SetAddressHandler : IHttpHandler
    {
        /// <summary>
        /// Indicates whether another IHttpHandler instance can use the current instance. 
        /// </summary>
        public bool IsReusable
        {
            get { return false; }
        }

        /// <summary>
        /// Enpoint process for this webservice call
        /// </summary>
        /// <param name="context"></param>
        public void ProcessRequest(HttpContext context)
        {
            string result = null;
            try
            {
                if (context.Request["data"] != null)
                {
                    JavaScriptSerializer jss = new JavaScriptSerializer();
                    string json = context.Request["data"];
                    SetAddressDTO s = jss.Deserialize<SetAddressDTO>(json);
                    result = SetAddress(s).ToString(CultureInfo.InvariantCulture);
                }
                else if (context.Request["address"] != null && context.Request["email"] != null && context.Request["password"] != null)
                {
                    JavaScriptSerializer jss = new JavaScriptSerializer();
                    string addressjson = context.Request["address"];
                    OrderAddress a = jss.Deserialize<OrderAddress>(addressjson);
                    result = SetAddress(context.Request["email"], context.Request["password"], a).ToString(CultureInfo.InvariantCulture);
                }
                else
                {
                    Renmenex.ContentUpdate.DevLog.Write(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.FullName, "SetAddressHandler.cs", "web service call", "parameters were not all set");
                    result = "-2";
                }
            }
            catch (Exception ex)
            {
                Renmenex.ContentUpdate.DevLog.Write(System.Reflection.MethodInfo.GetCurrentMethod().DeclaringType.FullName, "SetAddressHandler.cs", "web service call", ex.Message);
                result = "-1";
            }
            JavaScriptSerializer ser = new JavaScriptSerializer();
            result = ser.Serialize(result);

            // encapsulate in jsonp format
            string jsonpCallback = context.Request["callback"];
            if (!string.IsNullOrEmpty(jsonpCallback) && IsValidCallbackName(jsonpCallback))
            {
                result = context.Request["callback"] + "(" + result + ")";
            }

            // response
            context.Response.ContentType = "text/plain";
            context.Response.AppendHeader("Access-Control-Allow-Origin", "*");
            context.Response.Write(result);
        }
        private static bool IsValidCallbackName(string name)
        {
            return Regex.IsMatch(name, @"^[A-Za-z_$][\w$]*(\.[A-Za-z_$][\w$]*)*\z");
        }
        private int SetAddress(SetAddressDTO dto)
        {
            return SetAddress(dto.email, dto.password, dto.address);
        }
        /// <summary>
        /// First verifies if the given email + password combination are 
        /// corresponding to an existing Contact.
        /// Then the address is inserted/updated for this contact.
        /// </summary>
        /// <param name="email"></param>
        /// <param name="password"></param>
        /// <param name="address"></param>
        /// <returns>a negative login verification result: if the login failed
        /// -6: the given address is not an address of this contact
        /// 0: success, by default</returns>
        private int SetAddress(string email, string password, OrderAddress address)
        {
            int resultVerifyLogin = Helper.VerifyLogin(email, password);
            
            if (resultVerifyLogin < 0)
                return resultVerifyLogin;
            
            OrderAddress storedAddress = OrderAddress.GetAddress(resultVerifyLogin, address.AddressTypeID);
            if (storedAddress != null)
            {
                if (storedAddress.CustomerNr != address.CustomerNr)
                {
                    return -6;
                }
            }

            address.CustomerNr = resultVerifyLogin.ToString(CultureInfo.InvariantCulture);
            address.Save();

            return 0;
        }
    }
}
