using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate.Templates.PDF;
using Renmenex.Shop;

namespace Renmenex.ContentUpdate.WebServices.Public.Shop
{
    /// <summary>
    /// Saves an order of the public shop from its SaveOrderDTO: the order, its addresses and lines and, when asked,
    /// its PDF documents. The card-payment provider's side is in OrderProcessing.PostFinance.cs.
    /// </summary>
    public static partial class OrderProcessing
    {
        /// <summary>
        /// saves the order and sets dto.OrderId and dto.OrderNr.
        /// </summary>
        /// <returns>"0" when the order got the number the client was given, else the number it got</returns>
        public static string DoOrder(SaveOrderDTO dto)
        {
            // without a different billing address the shipping address is the billing address too
            OrderAddress billing = (dto.differentAddress ?? false) && dto.BillingAddress != null ? dto.BillingAddress : dto.ShippingAddress.Clone();
            Order order = new Order();
            order.PaymentID = dto.PaymentID ?? 0;
            order.CreateNewOrder();
            order.ContactID = dto.ContactId;
            order.LanguageID = dto.LanguageId;
            order.DeliveryDate = dto.DeliveryDate;
            order.CCardNr = dto.CCardNr;
            order.SpecialField1 = dto.SpecialField1;
            order.Comment = dto.Comment;
            order.ShippingCosts = dto.ShippingCosts;
            order.LowQuantitySurcharge = dto.LowQuantitySurcharge;
            order.ProductsCount = dto.ProductsCount ?? (dto.Products == null ? 0 : dto.Products.Sum(p => p.Quantity));
            order.TotalCosts = dto.TotalCosts ?? 0;
            order.TotalCostsExclVat = dto.TotalCostsExclVat;
            order.DifferentAddress = dto.differentAddress ?? false;
            order.DiscountId = dto.DiscountId;
            order.DiscountName = dto.DiscountName ?? string.Empty;
            order.DiscountPercent = dto.DiscountPercent;
            order.DiscountAmount = dto.DiscountAmount;
            order.DiscountCategoryIds = dto.DiscountCategoryIds ?? string.Empty;
            // the number the client was given (GetNewOrderNumberHandler) unless an order has it already; else SaveOrder
            // gives the next one
            if (dto.OrderNr > 0 && SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text,
                    "UPDATE SHOP_ORDER SET orderNr = @OrderNr WHERE order_id = @OrderId AND NOT EXISTS (SELECT order_id FROM SHOP_ORDER WHERE orderNr = @OrderNr)",
                    new SqlParameter("OrderNr", dto.OrderNr), new SqlParameter("OrderId", order.OrderID)) == 1)
            {
                order.OrderNr = dto.OrderNr;
            }
            order.SaveOrder();
            dto.OrderId = order.OrderID;

            dto.ShippingAddress.OrderID = order.OrderID;
            dto.ShippingAddress.AddressTypeID = (int)OrderAddress.OrderAddress_Type.Shipping;
            dto.ShippingAddress.Save();
            billing.OrderID = order.OrderID;
            billing.AddressTypeID = (int)OrderAddress.OrderAddress_Type.Billing;
            billing.Save();

            SimpleOrderProduct.SaveListOfSimpleOrderProducts(dto.Products, order.OrderID);

            if (dto.CreatePdf)
            {
                order.PDFPath = CreatePdf(dto.TemplateForBill, order);
                order.PDFGeneratedOrderDocument = CreatePdf(dto.TemplateForBillOfDelivery, order);
                order.SaveOrder();
            }

            string result = order.OrderNr == dto.OrderNr ? "0" : order.OrderNr.ToString(CultureInfo.InvariantCulture);
            dto.OrderNr = order.OrderNr;
            return result;
        }

        /// <summary>
        /// the order's document from the PDF template (its {{OrderId}} and {{OrderNr}} filled in); empty when there is
        /// no such template or the document fails, so that the saved order stands
        /// </summary>
        private static string CreatePdf(int templateId, Order order)
        {
            try
            {
                PDFTemplate template = templateId > 0 ? PDFTemplate.GetTemplate(templateId) : null;
                if (template == null) return string.Empty;
                var parameters = new List<KeyValuePair<string, string>>
                {
                    new KeyValuePair<string, string>("OrderId", order.OrderID.ToString(CultureInfo.InvariantCulture)),
                    new KeyValuePair<string, string>("OrderNr", order.OrderNr.ToString(CultureInfo.InvariantCulture))
                };
                return PDFGenerator.GeneratePdf(template, parameters, PDFGenerator.GetSavePath(template, parameters), order.OrderID, order.LanguageID) ?? string.Empty;
            }
            catch (Exception ex)
            {
                DevLog.Write("Renmenex.ContentUpdate.WebServices.Public.Shop.OrderProcessing.CreatePdf", "OrderProcessing.cs", "order document", ex.Message);
                return string.Empty;
            }
        }
    }
}
