/*
 * Serializable field bag for one old-address row. fk_CUB_log_NL_Contact_referenced is nullable,
 * and the rows where it is null are the ones OldAddressDataAccess.LoadAllDeletions returns.
 */
using System;

namespace Renmenex.Contact
{
    [Serializable()]
    public class OldAddressData : IOldAddressData
    {        
        public int oldaddress_id { get; set; }
        public Nullable<int> fk_CUB_log_NL_Contact_referenced { get; set; }
        public string firstname { get; set; }
        public string surname { get; set; }
        public string address_1 { get; set; }
        public string postalcode { get; set; }
        public string city { get; set; }
        public string phone { get; set; }
        public string email { get; set; }
        public string comment { get; set; }
    }
}
