/*
 * "p_" is put before a product id to form basket keys; several session names match literal keys
 * that OrderBasket and OrderService type out rather than read from here.
 */
namespace Renmenex.Product.Helper
{
    public class Setting
    {
        public const string DefaultPrefix = "p_";

        public const string SessionOrderBasket = "OrderBasket";
        public const string SessionConference = "Conference";
        public const string SessionContact = "Contact";
        public const string SessionBillingContact = "BillingContact";
        public const string SessionDeliveryContact = "DeliveryContact";
        public const string SessionIndividualBasket = "IndividualBasket";
        public const string SessionOrderSummary = "OrderSummary";
        public const string SessionBooking = "Booking";
    }
}
