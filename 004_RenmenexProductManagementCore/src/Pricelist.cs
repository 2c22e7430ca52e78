/*
 * Pricelist holds decimal and flag fields plus a Discounts list. Each Discount repeats the Disc, F
 * and T fields of PriceDiscount, but without an Id.
 */
using System.Collections.Generic;

namespace Renmenex.ProductManagement.Core
{
    public class Pricelist
    {
        public int Id;
        public string Nr;
        public decimal P1;
        public decimal P2;
        public decimal Disc;
        public decimal Vat;
        public bool Offer;
        public int Text;
        public List<Discount> Discounts;
    }
    public class Discount
    {
        public decimal Disc;
        public int F;
        public int T;
    }
}
