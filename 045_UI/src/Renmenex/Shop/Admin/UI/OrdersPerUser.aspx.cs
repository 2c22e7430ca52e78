/*
 * Renders an admin page listing one contact's shop orders and also serves JSON to the page's
 * script. Page_Load takes the contact id from the request, builds labelling for the user's UI
 * language, adds the contact tab bar and selects its orders tab. It then fills protected string
 * fields with serialized JSON: the first order results, the PDF templates usable for contact
 * orders and the active order statuses. The static web methods LoadOrders and GetProducts can also
 * be called from script, for orders at another index and for the product lines of one order.
 */
using System;
using System.Collections.Generic;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Web.Services;
using System.Web.Script.Services;
using System.Web.Script.Serialization;
using Renmenex.Contact.UI.Address;
using Renmenex.Shop.Admin.UI.tool.ShopAdmin.controls;
using Renmenex.ContentUpdate.Templates.PDF;
using Renmenex.Labelling;
using Renmenex.ContentUpdate;
using Renmenex.Contact.UI.Address.controls;

namespace Renmenex.Shop.Admin.UI {
    public partial class OrdersPerUser : System.Web.UI.Page {

        protected string MaskLanguage;
        protected string OrderJson = string.Empty;
        /// <summary>
        /// Stays the text "null" until a contact id is parsed, and otherwise holds that id as text.
        /// </summary>
        protected string ContactIdValue = "null";
        protected string usableTemplates = string.Empty;
        protected string orderStatuses = string.Empty;

        protected Renmenex.Labelling.Labelling CULabelling;

        protected void Page_Load(object sender, EventArgs e) {
            int? contactId = Helper.ParseNullableInt(Request.Params["ContactID"]);
            if (contactId.HasValue) {
                ContactIdValue = contactId.ToString();
            }

            CULabelling = initCULabelling(Identity.UILanguageId);

            // Without a contact id, the tab bar gets an empty string as the id.
            Address.AddressTabBar(ContactTabBar as TabBar, CULabelling, (contactId == null) ? "" : (contactId.Value).ToString());
            (ContactTabBar as TabBar).SetSelectedTabBasedOnCaption(string.IsNullOrEmpty(CULabelling.getString("ContactShopOrdersLabel")) ? "ContactShopOrdersLabel" : CULabelling.getString("ContactShopOrdersLabel"));
            // With no contact id, LoadOrders skips the query and returns an empty orders array
            // with isLastPossibleResultList true.
            OrderJson = LoadOrders(contactId);
            usableTemplates = LoadUsableTemplates();
            // Convert.ToInt32 returns 0 for a null string, so an unset MaskLanguage asks for the
            // statuses of language 0.
            orderStatuses = LoadActiveStatuses(Convert.ToInt32(MaskLanguage));
        }

        private string LoadUsableTemplates() {
            List<PDFTemplate> usableTemplates = PDFTemplate.LoadUsableTemplatesForContactOrders();

            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(usableTemplates);
        }

        private string LoadActiveStatuses(int language) {
            List<OrderStatus> orderStatuses = OrderStatus.LoadActiveStatuses(language);

            JavaScriptSerializer serializer = new JavaScriptSerializer();
            return serializer.Serialize(orderStatuses);
        }

        /// <summary>
        /// The local MaskLanguage shadows the field of the same name, so this method never sets the
        /// page field.
        /// </summary>
        private static Renmenex.Labelling.Labelling initCULabelling(int languageId) {
            string MaskLanguage = "0";
            try {
                MaskLanguage = languageId.ToString();
            } catch { }
            return new Renmenex.Labelling.Labelling(Convert.ToInt32(MaskLanguage));
        }

        /// <summary>
        /// Returns JSON shaped as orders plus isLastPossibleResultList, with each order reduced to
        /// display fields. HasPDF is true only when PDFPath is neither null nor empty.
        /// </summary>
        [WebMethod]
        [ScriptMethod(ResponseFormat = ResponseFormat.Json)]
        public static string LoadOrders(int? contactId, int index = 0) {
            List<Object> orderList = new List<object>();
            bool isLastPossibleResultList = true;

            if (contactId.HasValue) {
                // Sorts newest first, and the contact id is the only filter passed; every other
                // filter is null.
                var result = Order.GetPagedOrdersFilteredAndSorted(index, false, Order.PossibleSortExpression.DateDesc, null, null, null, null, null, null, 
                                                                    null, null, null, null, null, null, contactId);
                if (result != null) {
                    foreach (Order o in result.Orders) {
                        orderList.Add(new {
                            OrderID = o.OrderID,
                            Status = o.Status,
                            OrderNr = o.OrderNr,
                            OrderDate = o.OrderDate,
                            Comment = o.Comment,
                            TotalCosts = o.TotalCosts,
                            ProductsCount = o.ProductsCount,
                            HasPDF = !string.IsNullOrEmpty(o.PDFPath)
                        });
                    }
                }
                isLastPossibleResultList = result.IsLastPossibleResultList;
            }

            var serializer = new JavaScriptSerializer();
            return serializer.Serialize(new { orders = orderList, isLastPossibleResultList = isLastPossibleResultList });
        }

        /// <summary>
        /// Callable by HTTP GET. Returns the order's product lines plus its billing and shipping
        /// addresses as JSON.
        /// </summary>
        [WebMethod]
        [ScriptMethod(UseHttpGet = true, ResponseFormat = ResponseFormat.Json)]
        public static string GetProducts(int orderId) {
            List<SimpleOrderProduct> products = SimpleOrderProduct.GetListOfSimpleOrderProducts(orderId);

            Renmenex.Labelling.Labelling cuLabelling = initCULabelling(Identity.UILanguageId);
            Order o = new Order(orderId);

            // Shipping costs become an extra line only when positive, with quantity 1 and a total
            // equal to the price. For example, shipping 5.00 adds Price 5.00, Quantity 1 and Total
            // 5.00 under the labelled caption.
            if (o.ShippingCosts > 0) {
                products.Add(new SimpleOrderProduct(orderId) {
                    Price = o.ShippingCosts,
                    Quantity = 1,
                    ProductName = cuLabelling.getString("OrderShippingCostsLabel"),
                    Total = o.ShippingCosts
                } );
            }
            // The low-quantity surcharge is appended in the same way after shipping, so it lists
            // last when both apply.
            if (o.LowQuantitySurcharge > 0) {
                products.Add(new SimpleOrderProduct(orderId) {
                    Price = o.LowQuantitySurcharge,
                    Quantity = 1,
                    ProductName = cuLabelling.getString("OrderLowQuantitySurchargeLabel"),
                    Total = o.LowQuantitySurcharge
                } );
            }


            var serializer = new JavaScriptSerializer();
            return serializer.Serialize(new { products = products, BillingAddress = o.BillingAddress, ShippingAddress = o.ShippingAddress });
        }
    }
}
