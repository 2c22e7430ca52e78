/*
 * Stores two baskets, a conference and a contact as JSON strings in ASP.NET session state, and
 * builds new products, conferences and contacts from query-string values read through Utility.
 * Each of these session entries is reached through GetSessionByKey, which looks up the request's
 * "uniquekey" query value in a key-to-session dictionary kept in Application state and otherwise
 * uses the current session. GetSessionByKey calls InitSession first, so the first session seen
 * with a key is registered, and later requests bringing that key share it until SetSessionByKey or
 * DeleteSessionByKey changes the map. Basket changes read the whole basket, edit it and write it
 * all back.
 */
using Renmenex.ContentUpdate;
using Renmenex.Product.Helper.Dto;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Web;
using System.Web.SessionState;

namespace Renmenex.Product.Helper
{
    /// <summary>
    /// Class OrderBasket
    /// </summary>
    public class OrderBasket
    {
        #region events
        /// <summary>
        /// Application-state slot for the Dictionary&lt;string, HttpSessionState&gt; that maps
        /// uniquekey values to sessions; the dictionary stored there is edited in place, so entries
        /// added by one request are seen by later requests in the same application without storing
        /// it again.
        /// </summary>
        public const string ApplicationSessionStatesName = "SessionStates";

        /// <summary>
        /// Get the complete basket
        /// </summary>
        /// <returns></returns>
        public static Dictionary<string, OrderProduct> GetBasket(HttpContext context)
        {
            // Stays the result when the "OrderBasket" entry is missing, empty or fails to parse,
            // so a broken entry reads as an empty basket instead of throwing.
            Dictionary<string, OrderProduct> orderProducts = new Dictionary<string, OrderProduct>();
            HttpSessionState session = GetSessionByKey();

            if (session["OrderBasket"] != null && session["OrderBasket"].ToString() != string.Empty)
            {
                try
                {
                    orderProducts = JsonConvert.DeserializeObject<Dictionary<string, OrderProduct>>(session["OrderBasket"].ToString());
                }
                catch (Exception ex)
                {
                    // Only the exception message is passed to DevLog.Write; the unreadable text
                    // stays in the session, and the next AddProductToBasket replaces it with a
                    // basket holding just the new product, because it starts from this empty
                    // result.
                    DevLog.Write("GetBasket", ex.Message);
                }
            }

            return orderProducts;
        }

        /// <summary>
        /// Adds the product to basket.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="product">The product.</param>
        /// <returns></returns>
        public static Dictionary<string, OrderProduct> AddProductToBasket(HttpContext context, OrderProduct product)
        {
            HttpSessionState session = GetSessionByKey();
            Dictionary<string, OrderProduct> basketProducts = GetBasket(context);

            // A ProductId of zero or less, which GetRequestProduct yields when the query lacks a
            // valid id, stores nothing: the session is untouched and the basket comes back as
            // read.
            if (product.ProductId > 0)
            {
                // Keys are Setting.DefaultPrefix plus the id, so ProductId 42 gives "p_42";
                // removing first lets Add replace an earlier line for the same product, since
                // Dictionary.Add throws on an existing key. The new product replaces the old one
                // whole, with no merging of quantities.
                if (basketProducts.ContainsKey(Setting.DefaultPrefix + product.ProductId))
                {
                    basketProducts.Remove(Setting.DefaultPrefix + product.ProductId);
                }
                basketProducts.Add(Setting.DefaultPrefix + product.ProductId, product);

                // Only this write makes the change last; the returned dictionary was freshly
                // deserialized, so editing it afterwards leaves the session unchanged unless it is
                // written again.
                session["OrderBasket"] = JsonConvert.SerializeObject(basketProducts);
            }

            return basketProducts;
        }

        /// <summary>
        /// Removes the product from basket.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="productId">The product identifier.</param>
        /// <returns></returns>
        public static Dictionary<string, OrderProduct> RemoveProductFromBasket(HttpContext context, int productId)
        {
            Dictionary<string, OrderProduct> basketProducts = GetBasket(context);

            // The session is rewritten only when the key exists; removing an id that is not in the
            // basket leaves the stored JSON as it was.
            if (basketProducts.ContainsKey(Setting.DefaultPrefix + productId))
            {
                basketProducts.Remove(Setting.DefaultPrefix + productId);
                HttpSessionState session = GetSessionByKey();
                session["OrderBasket"] = JsonConvert.SerializeObject(basketProducts);
            }

            return basketProducts;
        }

        /// <summary>
        /// Gets the request product.
        /// </summary>
        /// <returns></returns>
        public static OrderProduct GetRequestProduct()
        {
            // Each value comes from Utility.GetQueryString, which returns the given default when
            // the key is absent, empty or fails to parse, so "ProductId=abc" gives 0. UniqueKey,
            // Quantity, Weight, WeightDelivery, TotalCost and Description are not read here and
            // keep their defaults of null or zero.
            OrderProduct product = new OrderProduct();

            product.ProductId = Utility.GetQueryString("ProductId", 0);
            product.MainProductId = Utility.GetQueryString("MainProductId", 0);
            product.ProductName = Utility.GetQueryString("ProductName", "");
            product.PriceList = Utility.GetQueryString("PriceList", 0);
            // decimal.TryParse uses the server's current culture here; in a culture with a point
            // as decimal separator, "12,50" is read as 1250 because the comma counts as a
            // thousands separator.
            product.Price = Utility.GetQueryString("Price", 0.0m);
            product.PriceText = Utility.GetQueryString("PriceText", string.Empty);
            product.PriceForm = Utility.GetQueryString("PriceFrom", false);
            product.PriceFormText = Utility.GetQueryString("PriceFormText", "");
            product.Vat = Utility.GetQueryString("Vat", "");
            product.Currency = Utility.GetQueryString("Currency", "");
            product.Period = Utility.GetQueryString("Period", "");

            // Bracketed keys such as "Phase[Id]" and "Phase[Value]" feed each pair; the pair
            // objects are built even when those keys are missing, so Phase, Theme and Service then
            // hold Id 0 and an empty Value rather than null.
            product.Phase = new IdValue(Utility.GetQueryString("Phase[Id]", 0), Utility.GetQueryString("Phase[Value]", ""));
            product.Theme = new IdValue(Utility.GetQueryString("Theme[Id]", 0), Utility.GetQueryString("Theme[Value]", ""));
            product.Service = new IdValue(Utility.GetQueryString("Service[Id]", 0), Utility.GetQueryString("Service[Value]", ""));
            product.Participant = new KeyValue(Utility.GetQueryString("Participant[Key]", ""), Utility.GetQueryString("Participant[Value]", ""));
            product.Duration = new KeyValue(Utility.GetQueryString("Duration[Key]", ""), Utility.GetQueryString("Duration[Value]", ""));

            return product;
        }

        /// <summary>
        /// Gets the conference.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns></returns>
        public static Conference GetConference(HttpContext context)
        {
            // Same read pattern as GetBasket for the "Conference" entry: missing, empty or
            // unparsable data gives a new Conference, and the parse error message goes to
            // DevLog.Write.
            HttpSessionState session = GetSessionByKey();
            Conference conference = new Conference();

            if (session["Conference"] != null && session["Conference"].ToString() != string.Empty)
            {
                try
                {
                    conference = JsonConvert.DeserializeObject<Conference>(session["Conference"].ToString());
                }
                catch (Exception ex)
                {
                    DevLog.Write("GetConference", ex.Message);
                }
            }

            return conference;
        }

        /// <summary>
        /// Sets the conference.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="conference">The conference.</param>
        public static void SetConference(HttpContext context, Conference conference)
        {
            HttpSessionState session = GetSessionByKey();
            session["Conference"] = JsonConvert.SerializeObject(conference);
        }

        /// <summary>
        /// Gets the request conference.
        /// </summary>
        /// <returns></returns>
        public static Conference GetRequestConference()
        {
            Conference conference = new Conference();

            conference.LiveHost = Utility.GetQueryString("LiveHost", "");
            conference.SelectedCountry = Utility.GetQueryString("SelectedCountry", "");
            // Has to come after the SelectedCountry line because that value is the fallback:
            // "?SelectedCountry=CH" with no Country gives Country "CH", while an explicit Country
            // wins.
            conference.Country = Utility.GetQueryString("Country", conference.SelectedCountry);
            conference.PostalCode = Utility.GetQueryString("PostalCode", "");
            conference.City = Utility.GetQueryString("City", "");
            conference.Type = Utility.GetQueryString("Type", "");
            conference.BeginDate = Utility.GetQueryString("BeginDate", "");
            conference.EndDate = Utility.GetQueryString("EndDate", "");
            // bool.TryParse accepts only "true" or "false" in any letter case, so "DateNotKnow=1"
            // leaves it false.
            conference.DateNotKnow = Utility.GetQueryString("DateNotKnow", false);
            conference.FormId = Utility.GetQueryString("FormId", 70097);
            conference.LanguageId = Utility.GetQueryString("LanguageId", 0);

            return conference;
        }

        /// <summary>
        /// Gets the contact.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns></returns>
        public static Contact GetContact(HttpContext context)
        {
            // Falls back to a new Contact when the "Contact" entry is missing, empty or
            // unparsable, passing the parse error message to DevLog.Write.
            Contact contact = new Contact();
            HttpSessionState session = GetSessionByKey();

            if (session["Contact"] != null && session["Contact"].ToString() != string.Empty)
            {
                try
                {
                    contact = JsonConvert.DeserializeObject<Contact>(session["Contact"].ToString());
                }
                catch (Exception ex)
                {
                    DevLog.Write("GetContact", ex.Message);
                }
            }
            return contact;
        }

        /// <summary>
        /// Sets the contact.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="contact">The contact.</param>
        public static void SetContact(HttpContext context, Contact contact)
        {
            HttpSessionState session = GetSessionByKey();
            session["Contact"] = JsonConvert.SerializeObject(contact);
        }

        /// <summary>
        /// Gets the request contact.
        /// </summary>
        /// <returns></returns>
        public static Contact GetRequestContact()
        {
            Contact contact = new Contact();

            contact.Salutation = Utility.GetQueryString("Salutation", "");
            contact.Firstname = Utility.GetQueryString("Firstname", "");
            contact.Lastname = Utility.GetQueryString("Lastname", "");
            contact.Company = Utility.GetQueryString("Company", "");
            contact.Department = Utility.GetQueryString("Department", "");
            contact.Position = Utility.GetQueryString("Position", "");
            contact.Address = Utility.GetQueryString("Address", "");
            // PostalCode and City use the same query keys as GetRequestConference, so one request
            // fills both objects alike.
            contact.PostalCode = Utility.GetQueryString("PostalCode", "");
            contact.City = Utility.GetQueryString("City", "");
            contact.Telephone = Utility.GetQueryString("Telephone", "");
            contact.Email = Utility.GetQueryString("Email", "");
            contact.Commentary = Utility.GetQueryString("Commentary", "");

            contact.NumberOfEvent = Utility.GetQueryString("NumberOfEvent", "");
            contact.KindOfEvent = Utility.GetQueryString("KindOfEvent", "");
            contact.EventSize = Utility.GetQueryString("EventSize", "");
            contact.Venue = Utility.GetQueryString("Venue", "");
            contact.ParticipantOrigin = Utility.GetQueryString("ParticipantOrigin", "");
            contact.Information = Utility.GetQueryString("Information", "");

            contact.UploadPath = Utility.GetQueryString("UploadPath", "");
            // "Files[]" is tried first, with "Files" as its fallback; repeated keys reach here as
            // one comma-joined string, so "Files[]=a.pdf&Files[]=b.pdf" gives "a.pdf,b.pdf".
            // Trim(',') strips only leading and trailing commas, turning "a.pdf,b.pdf," into
            // "a.pdf,b.pdf" while inner commas stay.
            contact.Files = Utility.GetQueryString("Files[]", Utility.GetQueryString("Files", "")).Trim(',');

            contact.FormId = Utility.GetQueryString("FormId", 70132);
            contact.LanguageId = Utility.GetQueryString("LanguageId", 0);

            return contact;
        }

        /// <summary>
        /// Gets the individual basket.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns></returns>
        public static Dictionary<string, IndividualProduct> GetIndividualBasket(HttpContext context)
        {
            HttpSessionState session = GetSessionByKey();
            Dictionary<string, IndividualProduct> orderProducts = new Dictionary<string, IndividualProduct>();

            // "IndividualBasket" is a separate session value from "OrderBasket", so the same "p_"
            // key can exist in both baskets; missing, empty or unparsable data gives an empty
            // dictionary.
            if (session["IndividualBasket"] != null && session["IndividualBasket"].ToString() != string.Empty)
            {
                try
                {
                    orderProducts = JsonConvert.DeserializeObject<Dictionary<string, IndividualProduct>>(session["IndividualBasket"].ToString());
                }
                catch (Exception ex)
                {
                    DevLog.Write("GetIndividualBasket", ex.Message);
                }
            }

            return orderProducts;
        }

        /// <summary>
        /// Adds the product to individual basket.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="product">The product.</param>
        /// <returns></returns>
        public static Dictionary<string, IndividualProduct> AddProductToIndividualBasket(HttpContext context, IndividualProduct product)
        {
            HttpSessionState session = GetSessionByKey();
            Dictionary<string, IndividualProduct> basketProducts = GetIndividualBasket(context);

            // Same rules as AddProductToBasket: a ProductId of zero or less is ignored, and an
            // existing "p_" plus id entry is replaced whole by the new product.
            if (product.ProductId > 0)
            {
                if (basketProducts.ContainsKey(Setting.DefaultPrefix + product.ProductId))
                {
                    basketProducts.Remove(Setting.DefaultPrefix + product.ProductId);
                }
                basketProducts.Add(Setting.DefaultPrefix + product.ProductId, product);

                session["IndividualBasket"] = JsonConvert.SerializeObject(basketProducts);
            }

            return basketProducts;
        }

        /// <summary>
        /// Removes the product from individual basket.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="productId">The product identifier.</param>
        /// <returns></returns>
        public static Dictionary<string, IndividualProduct> RemoveProductFromIndividualBasket(HttpContext context, int productId)
        {
            HttpSessionState session = GetSessionByKey();
            Dictionary<string, IndividualProduct> basketProducts = GetIndividualBasket(context);

            // Writes back only when the key exists, so an absent id leaves the stored basket
            // untouched.
            if (basketProducts.ContainsKey(Setting.DefaultPrefix + productId))
            {
                basketProducts.Remove(Setting.DefaultPrefix + productId);
                session["IndividualBasket"] = JsonConvert.SerializeObject(basketProducts);
            }

            return basketProducts;
        }
        #endregion

        #region session
        /// <summary>
        /// Inits the session.
        /// </summary>
        public static void InitSession()
        {
            InitSession(string.Empty);
        }

        /// <summary>
        /// Inits the session.
        /// </summary>
        /// <param name="key">The key.</param>
        public static void InitSession(string key)
        {
            if (string.IsNullOrEmpty(key))
            {
                key = GetRequestUniqueKey();
            }

            Dictionary<string, HttpSessionState> dict = new Dictionary<string, HttpSessionState>();
            if (HttpContext.Current.Application[ApplicationSessionStatesName] != null)
            {
                dict = (Dictionary<string, HttpSessionState>)HttpContext.Current.Application[ApplicationSessionStatesName];
                // An existing entry is kept, so the first session registered under a key stays
                // mapped until SetSessionByKey replaces it or DeleteSessionByKey drops it.
                if (!dict.ContainsKey(key))
                {
                    dict[key] = HttpContext.Current.Session;
                }
            }
            else
            {
                dict.Add(key, HttpContext.Current.Session);
                HttpContext.Current.Application[ApplicationSessionStatesName] = dict;
            }
        }

        /// <summary>
        /// Gets the request unique key.
        /// </summary>
        /// <returns></returns>
        public static string GetRequestUniqueKey()
        {
            // Empty when the query has no "uniquekey" value, which makes GetSessionByKey return
            // the current session.
            return Utility.GetQueryString("uniquekey", "");
        }

        /// <summary>
        /// Gets the session by key.
        /// </summary>
        /// <returns></returns>
        public static HttpSessionState GetSessionByKey()
        {
            return GetSessionByKey(string.Empty);
        }

        /// <summary>
        /// Gets the session by key.
        /// </summary>
        /// <param name="key">The key.</param>
        /// <returns></returns>
        public static HttpSessionState GetSessionByKey(string key)
        {
            if (string.IsNullOrEmpty(key))
            {
                key = GetRequestUniqueKey();
            }

            if (!string.IsNullOrEmpty(key))
            {
                // Registers the current session under the request's uniquekey before the lookup,
                // not under an explicitly passed key, so a request bringing a new uniquekey maps
                // it to its own session.
                OrderBasket.InitSession();

                Dictionary<string, HttpSessionState> dict = new Dictionary<string, HttpSessionState>();
                if (HttpContext.Current.Application[ApplicationSessionStatesName] != null)
                {
                    dict = (Dictionary<string, HttpSessionState>)HttpContext.Current.Application[ApplicationSessionStatesName];
                }

                // Example: a request from session A first sends uniquekey=k1, and A is registered;
                // a later request from session B with uniquekey=k1 gets A back, so both read and
                // write A's baskets, conference and contact.
                if (dict.ContainsKey(key))
                {
                    return dict[key];
                }
            }

            return HttpContext.Current.Session;
        }

        /// <summary>
        /// Sets the session by key.
        /// </summary>
        /// <param name="session">The session.</param>
        public static void SetSessionByKey(HttpSessionState session)
        {
            SetSessionByKey(string.Empty, session);
        }

        public static void SetSessionByKey(string key, HttpSessionState session)
        {
            if (string.IsNullOrEmpty(key))
            {
                key = GetRequestUniqueKey();
            }

            Dictionary<string, HttpSessionState> dict = new Dictionary<string, HttpSessionState>();
            if (HttpContext.Current.Application[ApplicationSessionStatesName] != null)
            {
                dict = (Dictionary<string, HttpSessionState>)HttpContext.Current.Application[ApplicationSessionStatesName];
                // Unlike InitSession, an existing entry is replaced here, so this is how a key is
                // pointed at a different session.
                if (dict.ContainsKey(key))
                {
                    dict[key] = session;
                }
                else
                {
                    dict.Add(key, session);
                }
            }
            else
            {
                dict.Add(key, session);
                HttpContext.Current.Application[ApplicationSessionStatesName] = dict;
            }
        }

        /// <summary>
        /// Delete the session by key.
        /// </summary>
        /// <param name="key">The key.</param>
        public static void DeleteSessionByKey(string key)
        {
            // Without a map in Application state, the removal works on a new empty dictionary and
            // changes nothing.
            Dictionary<string, HttpSessionState> dict = new Dictionary<string, HttpSessionState>();
            if (HttpContext.Current.Application[ApplicationSessionStatesName] != null)
            {
                dict = (Dictionary<string, HttpSessionState>)HttpContext.Current.Application[ApplicationSessionStatesName];
            }

            // A null key makes ContainsKey throw ArgumentNullException. Removing drops only the
            // mapping; the session's own entries stay, and the next GetSessionByKey for a request
            // with this key registers its current session afresh.
            if (dict.ContainsKey(key))
            {
                dict.Remove(key);
            }
        }
        #endregion
    }
}
