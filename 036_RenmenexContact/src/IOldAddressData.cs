/*
 * Declares the fields of an old address record: first name, surname, postal address, city, email,
 * phone and comment as strings, plus an integer id and a nullable integer reference field.
 */
namespace Renmenex.Contact
{
    #region using
    using System;
    #endregion

	public interface IOldAddressData
    {
        string address_1 { get; set; }
        string city { get; set; }
        string comment { get; set; }
        string email { get; set; }
        string firstname { get; set; }
        Nullable<int> fk_CUB_log_NL_Contact_referenced { get; set; }
        int oldaddress_id { get; set; }
        string phone { get; set; }
        string postalcode { get; set; }
        string surname { get; set; }
    }
}
