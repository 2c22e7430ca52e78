/*
 * Holds an order's ids, its details in a SortedDictionary ordered by integer key and a default
 * detail, and derives IsCompetition from the details.
 */
using Newtonsoft.Json;
using System.Collections.Generic;

namespace Renmenex.Product.Helper.Sollatra
{
    public class Order
    {
        public int OrderId { get; set; }
        public int OrderStatusId { get; set; }
        public int OrderTypeId { get; set; }
        public SortedDictionary<int, OrderDetail> OrderDetails { get; set; }
        public OrderDetail DefaultOrderDetail { get; set; }

        /// <summary>
        /// Example: null or empty details give true; one detail that is null or has OrderDetailId 0
        /// gives true; one with id 5, or any two details, give false.
        /// </summary>
        public bool IsCompetition
        {
            get
            {
                if(OrderDetails == null || OrderDetails.Count == 0)
                {
                    return true;
                }
                else
                {
                    if(OrderDetails.Count == 1)
                    {
                        foreach(KeyValuePair<int, OrderDetail> kvp in OrderDetails)
                        {
                            if(kvp.Value != null && kvp.Value.OrderDetailId > 0)
                            {
                                break;
                            }
                            else return true;
                        }
                    }
                }
                return false;
            }
        }   
    }
}
