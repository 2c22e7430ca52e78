/*
 * Describes one product line as public fields, which Newtonsoft serializes like properties;
 * OrderBasket files each under "p_" plus ProductId, so a basket keeps at most one line per
 * product.
 */
namespace Renmenex.Product.Helper.Dto
{
    public class OrderProduct
    {
        public string UniqueKey;
        public int ProductId;
        public int MainProductId;
        public string ProductName;
        public int PriceList;
        public decimal Price;
        public string PriceText;
        public string Currency;
        public string Period;
        public bool PriceForm;
        public string PriceFormText;
        public int Quantity;
        public decimal Weight;
        public decimal WeightDelivery;
        public decimal TotalCost;
        public string Vat;
        public string Description;
        public IdValue Phase;
        public IdValue Theme;
        public IdValue Service;
        public KeyValue Participant;
        public KeyValue Duration;
    }
}
