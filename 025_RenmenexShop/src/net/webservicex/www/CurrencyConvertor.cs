// Stand-in for the rest of the generated proxy of the public currency-conversion SOAP service
// (its host can't be had here). It keeps the proxy's types; ConversionRate answers 0, "no rate",
// for two different currencies, so CurrencyConverter falls back to the last stored rate.
namespace Renmenex.Shop.net.webservicex.www {
    using System.ComponentModel;

    public class CurrencyConvertor {

        /// <remarks>Milliseconds, as on the proxy; nothing is called.</remarks>
        public int Timeout { get; set; }

        public double ConversionRate(Currency FromCurrency, Currency ToCurrency) {
            return FromCurrency == ToCurrency ? 1 : 0;
        }
    }

    public class ConversionRateCompletedEventArgs : AsyncCompletedEventArgs {

        private object[] results;

        internal ConversionRateCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState) {
            this.results = results;
        }

        public double Result {
            get {
                this.RaiseExceptionIfNecessary();
                return ((double)(this.results[0]));
            }
        }
    }
}
