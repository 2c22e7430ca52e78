/*
 * Typed list of QuantityPrice objects over CollectionBase; the indexer casts stored items back to
 * QuantityPrice, and the class has no database access of its own.
 */
using System.Collections.Generic;
using System.Data.SqlClient;
using Microsoft.ApplicationBlocks.Data;
using System.Collections;

namespace Renmenex.Shop
{
    public class QuantityPrices : System.Collections.CollectionBase
    {

        public QuantityPrice this[int index]
        {
            get { return (QuantityPrice)List[index]; }
            set { List[index] = value; }
        }
        public void Add(QuantityPrice quantityPrice)
        {
            List.Add(quantityPrice);
        }
    }
}
