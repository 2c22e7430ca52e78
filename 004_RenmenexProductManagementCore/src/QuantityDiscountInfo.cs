/*
 * Plain fields: Id, N, the DateTime fields VldFr and VldTo, the integers QFr and QTo, and the
 * decimal D.
 */
using System;

namespace Renmenex.ProductManagement.Core
{
    public class QuantityDiscountInfo
    {
        public int Id;
        public string N;
        public DateTime VldFr;
        public DateTime VldTo;
        public int QFr;
        public int QTo;
        public decimal D;
    }
}
