/*
 * A typed list of ProductDescription objects; the indexer casts each stored item, so only
 * ProductDescription objects should be put in it.
 */
using System.Collections;

namespace Renmenex.Shop
{
    public class ProductDescriptions : CollectionBase
    {

        public ProductDescription this[int index]
        {
            get
            {
                return (ProductDescription)List[index];
            } 
            set
            {
                List[index] = value;
            }
        }


        public void Add(ProductDescription productDescription)
        {
            List.Add(productDescription);
        }
    }
}
