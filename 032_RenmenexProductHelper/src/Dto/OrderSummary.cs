/*
 * Holds cost totals, surcharges, total delivery weight and the chosen TransportType; TotalTax is
 * not stored but worked out on each read.
 */
namespace Renmenex.Product.Helper.Dto
{
    public class OrderSummary
    {
        public int Tax { get; set; }

        public double CostWithoutTax { get; set; }

        public double TotalCostWithTax { get; set; }

        public double TotalCostWithoutTax { get; set; }

        /// <summary>
        /// Example: TotalCostWithTax 120 and TotalCostWithoutTax 100 give 20, so it always matches
        /// the two totals.
        /// </summary>
        public double TotalTax { 
            get {
                return TotalCostWithTax - TotalCostWithoutTax;
            } 
        }

        public double SurchargeMinimum { get; set; }

        public double SurchargePackage { get; set; }

        public double SurchargeTransport { get; set; }

        public decimal TotalWeightDelivery { get; set; }

        public TransportType TransportType { get; set; }
    }
}
