/*
 * Carries a price list id with company and customer names; IsHashLogin starts false.
 */
namespace Renmenex.ProductManagement.Core
{
    public class ObjPriceListFinder
    {
        public int PriceListId;
        public string CompanyName;
        public string CustomerName;
        public bool IsHashLogin = false;
    }
}
