/*
 * Holds a product id and a string-keyed map of entries, each carrying a value, a type and a label
 * as strings.
 */
using System.Collections.Generic;

namespace Renmenex.Product.Helper.Dto
{
    public class IndividualProduct
    {
        public int ProductId {get; set;}
        public Dictionary<string, IndividualProductData> Data { get; set; }
    }

    public class IndividualProductData
    {
        public string val { get; set; }
        public string type { get; set; }
        public string label { get; set; }
    }
}
