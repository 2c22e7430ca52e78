using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
    /// <summary>
    /// Enumeration der Regel Aktionen.
    /// </summary>
    public sealed class RuleAction
    {
        /// <summary>
        /// Registrierung, Eintragung in den Verteiler.
        /// </summary>
        public const int RegistrationSubscription = 10;

        /// <summary>
        /// Eintragung in den Verteiler.
        /// </summary>
        public const int Subscription = 11;

        /// <summary>
        /// Eintragung in den Verteiler bei Imports.
        /// </summary>
        public const int SubscriptionImport = 18;

        /// <summary>
        /// Unsubscription codes occupy the 30s, as subscription codes occupy the 10s; the import
        /// variants end in 8 and 9, matching SubscriptionImport = 18. Keep new codes inside these
        /// bands.
        /// </summary>
        public const int Unsubscription = 30;
        public const int UnsubscriptionImport = 38;
        public const int UnsubscriptionImportDelete = 39;
    }
} 
