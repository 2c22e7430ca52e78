namespace Renmenex.Product.Helper.Dto
{
    public class Booking
    {
        /// <summary>
        /// Gets or sets the booking number.
        /// </summary>
        /// <value>
        /// The booking number.
        /// </value>
        public string BookingNumber { get; set; }

        /// <summary>
        /// Gets or sets the hotel identifier.
        /// </summary>
        /// <value>
        /// The hotel identifier.
        /// </value>
        public int HotelId { get; set; }

        /// <summary>
        /// Gets or sets the offer number.
        /// </summary>
        /// <value>
        /// The offer number.
        /// </value>
        public string OfferNumber { get; set; }

        /// <summary>
        /// Gets or sets the name of the offer.
        /// </summary>
        /// <value>
        /// The name of the offer.
        /// </value>
        public string OfferName { get; set; }

        /// <summary>
        /// Gets or sets the type of the offer.
        /// </summary>
        /// <value>
        /// The type of the offer.
        /// </value>
        public string OfferType { get; set; }

        /// <summary>
        /// Gets or sets the date arrival.
        /// </summary>
        /// <value>
        /// The date arrival.
        /// </value>
        public string DateArrival { get; set; }

        /// <summary>
        /// Gets or sets the date departure.
        /// </summary>
        /// <value>
        /// The date departure.
        /// </value>
        public string DateDeparture { get; set; }

        /// <summary>
        /// Gets or sets the number of person.
        /// </summary>
        /// <value>
        /// The number of person.
        /// </value>
        public int NumberOfPerson { get; set; }

        /// <summary>
        /// Gets or sets the number of day.
        /// </summary>
        /// <value>
        /// The number of day.
        /// </value>
        public int NumberOfDay { get; set; }

        /// <summary>
        /// Gets or sets the price per person.
        /// </summary>
        /// <value>
        /// The price per person.
        /// </value>
        public double PricePerPerson { get; set; }

        /// <summary>
        /// Gets or sets the total price.
        /// </summary>
        /// <value>
        /// The total price.
        /// </value>
        public double TotalPrice { get; set; }

        /// <summary>
        /// Gets or sets the currency.
        /// </summary>
        /// <value>
        /// The currency.
        /// </value>
        public string Currency { get; set; }

        /// <summary>
        /// Gets or sets the tax text.
        /// </summary>
        /// <value>
        /// The tax text.
        /// </value>
        public string TaxText { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this booking can be cancelled.
        /// </summary>
        /// <value>
        ///   <c>true</c> if this booking can be cancelled; otherwise, <c>false</c>.
        /// </value>
        public bool CanBeCancelled { get; set; }

        /// <summary>
        /// Gets or sets the language identifier.
        /// </summary>
        /// <value>
        /// The language identifier.
        /// </value>
        public int LanguageId { get; set; }

        public Contact Contact { get; set; }
    }
}
