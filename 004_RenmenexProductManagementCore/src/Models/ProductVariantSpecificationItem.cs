/*
 * One specification row of a product variant; Product filters lists of these by SpecificationId
 * for Durations and Participators.
 */
namespace Renmenex.ProductManagement.Core.Models
{
    public class ProductVariantSpecificationItem
    {
        public int ProductVariant_SpecificationId { get; set; }
        public int SpecificationId { get; set; }
        public int ProductVariant_SpecificationValueId { get; set; }
        public string Specification { get; set; }
    }
}
