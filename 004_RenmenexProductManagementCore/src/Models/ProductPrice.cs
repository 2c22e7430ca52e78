/*
 * One price of a product within a price list, currency and period, holding both Price and
 * PriceWithVAT.
 */
namespace Renmenex.ProductManagement.Core.Models
{
    public class ProductPrice
    {
        public int PriceDefinitionId { get; set; }
        public double Price { get; set; }
        public double PriceWithVAT { get; set; }
        public int PriceListId { get; set; }
        public int PriceTypeId { get; set; }
        public int CurrencyId { get; set; }
        public string Currency { get; set; }
        public int PeriodId { get; set; }
        public string PricePeriod { get; set; }
        public int PriceTextId { get; set; }
        public string PriceText { get; set; }

        /// <summary>
        /// PriceTextId 1 makes IsRequestPrice true and 2 makes IsPriceFrom true; any other value
        /// leaves both false.
        /// </summary>
        public bool IsRequestPrice
        {
            get { return PriceTextId == 1; }
        }

        public bool IsPriceFrom
        {
            get { return PriceTextId == 2; }
        }
    }
}
