using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
    /// <summary>
    /// Enumeration der Regel Formulartypen.
    /// </summary>
    public sealed class RuleFormType
    {
        /// <summary>
        /// Registrierungs Formular.
        /// </summary>
        public const int Registration = 10;

        /// <summary>
        /// Profile Formular.
        /// </summary>
        public const int Profile = 20;

        /// <summary>
        /// Kontakt Formular.
        /// </summary>
        public const int ContactForm = 50;

        /// <summary>
        /// Form type for address imports; it follows the spacing of ten or more between form types,
        /// leaving room for new types in between.
        /// </summary>
        public const int AddressImport = 80;
    }
} 
