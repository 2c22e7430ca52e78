/*
 * A category with its name, Level and Checked flag, holding both its product ids and loaded
 * Product objects.
 */
using System.Collections.Generic;

namespace Renmenex.ProductManagement.Core
{
    public class ProductCategory : BaseModel
    {
        public string Name { get; set; }
        public List<int> ProductIds { get; set; }
        public List<Product> Products { get; set; }
        public int Level { get; set; }
        public bool Checked { get; set; }
    }

}
