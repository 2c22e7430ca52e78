/*
 * Pairs a search parameter's id and text with one value's id and text.
 */
namespace Renmenex.ProductManagement.Core
{
    public class SearchParamValue
    {
        public int SearchParamId {get; set;}
        public string SearchParameter { get; set; }
        public int SearchValueId { get; set; }
        public string SearchValue { get; set; }
  }
}
