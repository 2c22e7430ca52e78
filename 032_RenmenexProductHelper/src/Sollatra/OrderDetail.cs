namespace Renmenex.Product.Helper.Sollatra
{
    /// <summary>One line of a customer order (Order.OrderDetails, the OrderService basket).</summary>
    public class OrderDetail
    {
        public int OrderDetailId { get; set; }
        public int ProductId { get; set; }
    }
}
