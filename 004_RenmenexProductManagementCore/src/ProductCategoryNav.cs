/*
 * Navigation entry for a page with its product count and first product; IsSingleProduct is true
 * only when TotalProducts is exactly 1.
 */
namespace Renmenex.ProductManagement.Core
{
    public class ProductCategoryNav
    {
        public int PageId { get; set; }
        public string ObjName { get; set; }
        public int ContainerId { get; set; }
        public int FirstProductId { get; set; }
        public int TotalProducts { get; set; }
        public Product FirstProduct { get; set; }

        public bool IsSingleProduct()
        {
            return TotalProducts == 1;
        }
    }
}
