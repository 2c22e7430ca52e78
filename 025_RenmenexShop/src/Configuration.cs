/*
 * Exposes shop settings that are read through Utility.GetSettingValue on every access, with
 * nothing cached. ShowShopOrdersOnContact is true only for the exact value "1".
 */
using System;
using Renmenex.ContentUpdate;

namespace Renmenex.Shop
{
    public class Configuration
    {
        public static bool ShowShopOrdersOnContact { get { return Utility.GetSettingValue("SHOP_ContactShopOrders") == "1"; } } 
        public static string PathToOrdersPerUser { get { return Utility.GetSettingValue("SHOP_PathToOrdersPerUser"); } }
        public static string ContactShopOrdersLabel = "ContactShopOrdersLabel";
        private const string _NumberOfOrdersToDisplayOnContactShopOrders = "SHOP_NumberOfOrdersToDisplayOnContactShopOrders";

        /// <summary>
        /// A missing or unparseable value falls back to 18, and results below 3 are raised to 3, so
        /// "1" gives 3 and "25" gives 25. The setter stores the raw number, so writing 1 still
        /// reads back as 3.
        /// </summary>
        public static int NumberOfOrdersToDisplayOnContactShopOrders
        {
            get 
            {
                int numberOfOrders;
                string temp = Utility.GetSettingValue(_NumberOfOrdersToDisplayOnContactShopOrders);
                if (!Int32.TryParse(temp,out numberOfOrders))
                {
                    numberOfOrders = 18;
                }
                
                return numberOfOrders<3 ? 3 : numberOfOrders;
            }
            set
            {
                Utility.WriteSettingValue(_NumberOfOrdersToDisplayOnContactShopOrders, value.ToString());
            }
        }
    }

   
}
