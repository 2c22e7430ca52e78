/*
 * Plain data carrier for saving an order: contact, order and language ids, billing and shipping
 * addresses, discount data, product lines, template and PDF choices, and precomputed totals. It
 * has no behavior; nullable members can be left null, while the non-nullable ones default to 0,
 * false or null.
 */
using System.Collections.Generic;
namespace Renmenex.Shop
{
    public class SaveOrderDTO{
        public int ContactId { get; set; }
        public int OrderId { get; set; }
        public int LanguageId { get; set; }
        public int OrderNr { get; set; }
        public string DeliveryDate { get; set; }
        public string CCardNr { get; set; }
        public string SpecialField1 { get; set; }
        public string Comment { get; set; }
        public int? PaymentID { get; set; }
        public double ShippingCosts { get; set; }
        public double LowQuantitySurcharge { get; set; }
        /// <summary>
        /// Nullable, unlike ShippingCosts and LowQuantitySurcharge, so a net amount can be left
        /// unset while the gross amount is always a number.
        /// </summary>
        public double? ShippingCostsWithoutTax { get; set; }
        public double? LowQuantitySurchargeWithoutTax { get; set; }
        public OrderAddress BillingAddress { get; set; }
        public OrderAddress ShippingAddress { get; set; }
        public bool HasDiscount { get; set; }
        public int DiscountId { get; set; }
        public string DiscountCode { get; set; }
        public string DiscountName { get; set; }
        public double DiscountAmount { get; set; }
        public double DiscountPercent { get; set; }
        public string DiscountCategoryIds { get; set; }
        public string DiscountMessage { get; set; }
        public List<SimpleOrderProduct> Products { get; set; }
        public int TemplateForBill { get; set; }
        public int TemplateForBillOfDelivery { get; set; }
        public bool CreatePdf { get; set; }
        public double? TotalCosts { get; set; }
        public double? TotalProductsValue { get; set; }
        public double? TotalCostsExclVat { get; set; }
        public int? ProductsCount { get; set; }
        public bool? differentAddress { get; set; }
        public List<TaxByGroup> TaxesByGroup { get; set; }
    }
    /// <summary>
    /// One VAT rate with its total price; both are public nullable fields, not properties, so each
    /// can be left null.
    /// </summary>
    public class TaxByGroup{
        public double? VAT;
        public double? TotalPrice;
    }
}
