/*
 * Keeps an order, a basket of order details keyed by string and a contact as JSON strings in the
 * request's own ASP.NET session, serializing with Newtonsoft. Readers fall back to a new object
 * when an entry is missing, empty or fails to parse. Every session access here goes directly to
 * context.Session instead of through the uniquekey map OrderBasket uses, so the caller's context
 * decides which session is touched. Basket changes read the whole basket, edit the dictionary and
 * write it all back under the same key.
 */
using Renmenex.ContentUpdate;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Web;
using System.Web.SessionState;

namespace Renmenex.Product.Helper.Sollatra
{
    /// <summary>
    /// Class OrderService
    /// </summary>
    public class OrderService
    {
        #region events
        /// <summary>
        /// Gets the order.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns></returns>
        public static Order GetOrder(HttpContext context)
        {
            // Reads the "Conference" entry and deserializes it as an Order; missing, empty or
            // unparsable data gives a new Order, and the parse error message goes to DevLog.Write.
            Order order = new Order();
            HttpSessionState session = context.Session;
            if (session["Conference"] != null && session["Conference"].ToString() != string.Empty)
            {
                try
                {
                    order = JsonConvert.DeserializeObject<Order>(session["Conference"].ToString());
                }
                catch(Exception ex)
                {
                    DevLog.Write("GetOrder", ex.Message);
                }
            }

            return order;
        }

        /// <summary>
        /// Sets the order.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="order">The order.</param>
        public static void SetOrder(HttpContext context, Order order)
        {
            // Stores the whole order as one JSON string; the details map is written as a JSON
            // object keyed by its integers and comes back sorted by key.
            HttpSessionState session = context.Session;
            session["Conference"] = JsonConvert.SerializeObject(order);
        }

        /// <summary>
        /// Gets the request order.
        /// </summary>
        /// <returns></returns>
        public static Order GetRequestOrder()
        {
            return new Order();
        }

        /// <summary>
        /// Get the complete basket
        /// </summary>
        /// <returns></returns>
        public static Dictionary<string, OrderDetail> GetBasket(HttpContext context)
        {
            // Reads the "OrderBasket" entry as OrderDetail values keyed by string; missing, empty
            // or unparsable data gives an empty dictionary.
            Dictionary<string, OrderDetail> orderProducts = new Dictionary<string, OrderDetail>();
            HttpSessionState session = context.Session;

            if (session["OrderBasket"] != null && session["OrderBasket"].ToString() != string.Empty)
            {
                try
                {
                    orderProducts = JsonConvert.DeserializeObject<Dictionary<string, OrderDetail>>(session["OrderBasket"].ToString());
                }
                catch (Exception ex)
                {
                    DevLog.Write("GetBasket", ex.Message);
                }
            }

            return orderProducts;
        }

        /// <summary>
        /// Adds the order detail to basket.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="product">The product.</param>
        /// <returns></returns>
        public static Dictionary<string, OrderDetail> AddOrderDetailToBasket(HttpContext context, OrderDetail product)
        {
            HttpSessionState session = context.Session;
            Dictionary<string, OrderDetail> basketProducts = GetBasket(context);

            // Details with a ProductId of zero or less are skipped; the basket comes back
            // unchanged and nothing is written.
            if (product.ProductId > 0)
            {
                // The key is "p_" plus ProductId, so 7 gives "p_7"; removing first lets Add
                // replace an earlier detail for the same product, which Dictionary.Add would
                // otherwise reject with an exception.
                if (basketProducts.ContainsKey(Setting.DefaultPrefix + product.ProductId))
                {
                    basketProducts.Remove(Setting.DefaultPrefix + product.ProductId);
                }
                basketProducts.Add(Setting.DefaultPrefix + product.ProductId, product);

                // The session changes only here, when the full basket is written back as JSON.
                session["OrderBasket"] = JsonConvert.SerializeObject(basketProducts);
            }
            return basketProducts;
        }

        /// <summary>
        /// Removes the order detail from basket.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="productId">The product identifier.</param>
        /// <returns></returns>
        public static Dictionary<string, OrderDetail> RemoveOrderDetailFromBasket(HttpContext context, int productId)
        {
            HttpSessionState session = context.Session;
            Dictionary<string, OrderDetail> basketProducts = GetBasket(context);

            // The session is rewritten only when the key exists; an absent id returns the basket
            // as read.
            if (basketProducts.ContainsKey(Setting.DefaultPrefix + productId))
            {
                basketProducts.Remove(Setting.DefaultPrefix + productId);
                session["OrderBasket"] = JsonConvert.SerializeObject(basketProducts);
            }

            return basketProducts;
        }

        /// <summary>
        /// Gets the request order detail.
        /// </summary>
        /// <returns></returns>
        public static OrderDetail GetRequestOrderDetail()
        {
            return new OrderDetail();
        }


        /// <summary>
        /// Gets the contact.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <returns></returns>
        public static Contact GetContact(HttpContext context)
        {
            // Missing, empty or unparsable "Contact" data gives a new Contact, and the error
            // message goes to DevLog.Write.
            Contact contact = new Contact();
            HttpSessionState session = context.Session;

            if (session["Contact"] != null && session["Contact"].ToString() != string.Empty)
            {
                try
                {
                    contact = JsonConvert.DeserializeObject<Contact>(session["Contact"].ToString());
                }
                catch(Exception ex)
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
            // Overwrites the "Contact" entry of the request's own session with the serialized
            // contact.
            HttpSessionState session = context.Session;
            session["Contact"] = JsonConvert.SerializeObject(contact);
        }

        /// <summary>
        /// Gets the request contact.
        /// </summary>
        /// <returns></returns>
        public static Contact GetRequestContact()
        {
            return new Contact();
        }
        #endregion

    }
}
