/*
 * Holds a decimal Disc with its Id and the integer fields F and T.
 */
namespace Renmenex.ProductManagement.Core
{
    public class PriceDiscount
    {
        public int Id;
        public decimal Disc;
        public int F;
        public int T;
    }
}
