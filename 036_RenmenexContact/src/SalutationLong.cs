using System.Data.SqlClient;
using Renmenex.Utility;

namespace Renmenex.Contact
{
    /// <summary>
    /// A long salutation.
    /// </summary>
    public class SalutationLong
    {
        /// <summary>
        /// SalutationLong ID
        /// </summary>
        public int ID { get; set; }
        /// <summary>
        /// The singular of the Salutation.
        /// </summary>
        public string SalutationLongSingular { get; set; }
        /// <summary>
        /// The long text of the Salutation.
        /// </summary>
        public string SalutationLongText { get; set; }
        /// <summary>
        /// The plural of the Salutation.
        /// </summary>
        public string SalutationLongPlural { get; set; }
        /// <summary>
        /// The language of the Salutation.
        /// </summary>
        public int LanguageID { get; set; }
        /// <summary>
        /// The sex of the Salutation.
        /// </summary>
        public int SexID { get; set; }
        /// <summary>
        /// The state of the Salutation.
        /// </summary>
        public int Status { get; set; }
    }
}
