namespace Renmenex.Product.Helper
{
    /// <summary>The conference data of a booking request, kept in the session as JSON (OrderBasket).</summary>
    public class Conference
    {
        public string Type;
        public string BeginDate;
        public string EndDate;
        public bool DateNotKnow;
        public string City;
        public string Country;
        public string PostalCode;
        public string SelectedCountry;
        public string LiveHost;
        public int LanguageId;
        public int FormId;
    }
}
