namespace Renmenex.Product.Helper
{
    /// <summary>The contact data of an order or booking request, kept in the session as JSON (OrderBasket,
    /// Sollatra.OrderService).</summary>
    public class Contact
    {
        public string Salutation;
        public string Firstname;
        public string Lastname;
        public string Company;
        public string Department;
        public string Position;
        public string Address;
        public string PostalCode;
        public string City;
        public string Telephone;
        public string Email;
        public string Commentary;
        public string NumberOfEvent;
        public string KindOfEvent;
        public string EventSize;
        public string Venue;
        public string ParticipantOrigin;
        public string Information;
        public string UploadPath;
        public string Files;
        public int FormId;
        public int LanguageId;
    }
}
