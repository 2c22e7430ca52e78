/*
 * Contact record that ContactDataPool fills through Dapper queries. LoadContactById fills
 * salutation and country from left-joined tables, while the other queries select only NL_CONTACT
 * columns. contact_id and fk_contacttype_id are public fields, unlike the other members, which are
 * auto-properties.
 */
using Renmenex.ProductManagement.Core.DAL;

namespace Renmenex.ProductManagement.Core
{
    public class Contact 
    {
        public int contact_id;
        public int? fk_salutation_id { get; set; }
        public int fk_contacttype_id;
        public string surname { get; set; }
        public string firstname { get; set; }
        public string address_1 { get; set; }
        public string postbox { get; set; }
        public string postalcode { get; set; }
        public string city { get; set; }
        public string email { get; set; }
        public int? countrycode { get; set; }
        public string department { get; set; }
        public string phone { get; set; }
        public string company { get; set; }
        public string salutation{ get; set; }
        public string country { get; set; }
        public string customerNr { get; set; }
    }
}
