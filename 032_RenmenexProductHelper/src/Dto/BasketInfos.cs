/*
 * Groups in one object the main, billing and delivery contacts, the conference, both string-keyed
 * baskets and the order summary, so they travel together.
 */
using System.Collections.Generic;

namespace Renmenex.Product.Helper.Dto
{
    public class BasketInfos
    {
        public Contact Contact { get; set; }

        public Contact BillingContact { get; set; }

        public Contact DeliveryContact { get; set; }

        public Conference Conference { get; set; }

        public Dictionary<string, OrderProduct> OrderProducts { get; set; }

        public Dictionary<string, IndividualProduct> IndividualProducts { get; set; }

        public OrderSummary OrderSummary { get; set; }
    }
}
