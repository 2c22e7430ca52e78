/*
 * Links one search ParamId to its value ids, kept together as a single string.
 */
namespace Renmenex.ProductManagement.Core
{
    public class ProductSearchParamValue
    {
        public int ParamId {get; set;}
        public string SearchValueIds { get; set; }
  }
}
