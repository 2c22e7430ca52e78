/*
 * Reads and writes shop data with SqlHelper against the connection string DBTools.DSN: payment
 * methods, order addresses, order statuses and order product lines, plus typed collections of
 * order products and orders. Each loader runs parameterised inline SQL or a stored procedure, then
 * copies columns from a SqlDataReader into properties through DBTools conversion helpers.
 * OrderAddress can fall back from a contact's most recent order address to the contact record
 * itself. OrderStatus moves existing orders to another status and updates the status row inside
 * one TransactionScope. OrderProduct recalculates price, total and tax total before writing a new
 * quantity, and Orders.Search builds its query from filter and sort text supplied by the caller.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;
using System.Linq;
using System.Transactions;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
    /// <summary>
    /// Holds one payment method row in the current language; assigning ID is what fills the other
    /// properties from the database.
    /// </summary>
    public  class Payment
    {
        public Payment()
        {
        }

        #region "Properties"

        private int mID;
        /// <summary>
        /// The setter stores the value first and then calls Load, so when no active row matches, ID
        /// keeps the assigned number and the other properties keep their previous values.
        /// </summary>
        public int ID
        {
            get
            {
                return mID;
            }
            set
            {
                mID = value;
                // Load filters on mLanguageID, so LanguageID has to be set before ID; setting it
                // afterwards does not reload the row.
                Load(mID);
            }
        }

        public Boolean Status {get;set;}
        public Boolean CCard {get;set;}
        public string PaymentName {get;set;}
        /// <summary>
        /// Starts at the language returned by UtilCommon.GetDefaultLanguage when the object is
        /// created, so a Payment that never has LanguageID set looks up rows in that language.
        /// </summary>
        private int mLanguageID = UtilCommon.GetDefaultLanguage();
        public int LanguageID 
        {
            get { return mLanguageID; }
            set { mLanguageID = value;}        
        }
        
        #endregion

        /// <summary>
        /// Numbers the payment kinds from 1, so no member has the value 0 that an unset int field
        /// holds.
        /// </summary>
        public enum PaymentType
        {
            PayInAdvance = 1,
            PayLater = 2 ,
            PayByCreditCard = 3        
        }
        

        /// <summary>
        /// Only rows with status = 1 and the given language match, so an inactive method or one
        /// missing in that language leaves the object unchanged.
        /// </summary>
        public void Load(int PaymentID)
        {
            SqlParameter[] objParam = new SqlParameter[2] {
                new SqlParameter("PaymentId", PaymentID.ToString()),
                new SqlParameter("LanguageId", mLanguageID)
            };

            using (SqlDataReader paymentsdReader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "SELECT * FROM SHOP_PAYMENT WHERE status = 1 AND fk_Language_id = @LanguageId" +
                                 " AND payment_id = @PaymentId ", objParam))
            {
                // Only the first row is read; the id and language filters make this the single
                // matching method when one exists.
                if (paymentsdReader.Read())
                {
                    mID = DBTools.ToInt32(paymentsdReader["payment_id"]);
                    PaymentName = DBTools.ToString(paymentsdReader["paymentMethod"]);
                    Status = DBTools.ToBoolean(paymentsdReader["status"]);
                    CCard = DBTools.ToBoolean(paymentsdReader["show_ccard"]);
                    // The language is read back from the row, which matches the requested one
                    // because of the WHERE clause.
                    mLanguageID = DBTools.ToInt32(paymentsdReader["fk_language_id"]);
                }
            }
        }

    }

    [Serializable]
    public class OrderAddress
    {
        /// <summary>
        /// Copies the contact's address fields one by one; the source names differ from these
        /// properties in places, such as SurName to LastName, CountryCode to Country and
        /// Departement to Department. Association and CustomerNr are not taken from the contact and
        /// start out empty.
        /// </summary>
        public OrderAddress(Renmenex.Contact.Contact contact)
        {
            Association = "";
            Address1 = contact.Address1;
            Address2 = contact.Address2;
            City = contact.City;
            Country = contact.CountryCode;
            Company = contact.Company;
            CustomerNr = "";
            EMail = contact.Email;
            Fax = contact.Fax;
            FirstName = contact.FirstName;
            LastName = contact.SurName;
            Mobile = contact.Mobile;
            Phone = contact.Phone;
            PostalCode = contact.PostalCode;
            Salutation = contact.Salutation;
            Department = contact.Departement;
            PostBox = contact.PostBox;
        }
        /// <summary>
        /// Sets every string property to an empty string. Save passes these strings as parameter
        /// values, and ADO.NET treats a null Value as a parameter that was not supplied rather than
        /// as SQL NULL, so empty strings keep every parameter present.
        /// </summary>
        public OrderAddress()
        {
            Association = "";
            Address1 = "";
            Address2 = "";
            City = "";
            Country = "";
            Company = "";
            CustomerNr = "";
            EMail = "";
            Fax = "";
            FirstName = "";
            LastName = "";
            Mobile = "";
            Phone = "";
            PostalCode = "";
            Salutation = "";
            Department = "";
            PostBox = "";
        }

        #region "Properties"
        
        public int ID { get; set; }
        public int OrderID { get; set; }
        public int AddressTypeID { get; set; }
        public string Salutation { get; set; }
        public string FirstName { get; set; }
        public string LastName { get; set; }
        public string Company { get; set; }
        public string Address1 { get; set; }
        public string Address2 { get; set; }
        public string PostalCode { get; set; }
        public string City { get; set; }
        public string EMail { get; set; }
        public string Phone { get; set; }
        public string Fax { get; set; }
        public string CustomerNr { get; set; }
        public string Country { get; set; }
        public string Association { get; set; }
        public string Mobile { get; set; }
        public int? ContactType { get; set; }
        public string Department { get; set; }
        public string PostBox { get; set; }
        public int? CountryId { get; set; }
        public int? SalutationId { get; set; }
        /// <summary>
        /// The nullable ContactType, CountryId, SalutationId and subscribeToNewsletter are used
        /// only by SaveOrderNLContact and Clone; none of the loaders in this class sets them.
        /// </summary>
        public bool? subscribeToNewsletter { get; set; }
        #endregion
        /// <summary>
        /// Add or updates address in database
        /// </summary>
        public void Save()
        {
            // Passes 19 parameters: order and address type as ints, plus the text fields with the
            // lengths declared here. ID is not sent, so the procedure only learns which row to
            // touch from these values, among them order_id and addresstype_id.
            SqlParameter[] objParam = new SqlParameter[19]
            {
               new SqlParameter("@order_id", SqlDbType.Int)  {Value = OrderID},
               new SqlParameter("@addresstype_id", SqlDbType.Int)  {Value = AddressTypeID},
               new SqlParameter("@salutation", SqlDbType.VarChar, 50)  {Value = Salutation},
               new SqlParameter("@firstname", SqlDbType.VarChar, 50)  {Value = FirstName},
               new SqlParameter("@lastname", SqlDbType.VarChar, 50)  {Value = LastName},
               new SqlParameter("@company", SqlDbType.VarChar, 50)  {Value = Company},
               new SqlParameter("@address_1", SqlDbType.VarChar,100)  {Value = Address1},
               new SqlParameter("@address_2", SqlDbType.VarChar,100)  {Value = Address2},
               new SqlParameter("@postalcode", SqlDbType.VarChar, 50)  {Value = PostalCode},
               new SqlParameter("@city", SqlDbType.VarChar, 50)  {Value = City},
               new SqlParameter("@country", SqlDbType.VarChar, 50)  {Value = Country},
               new SqlParameter("@email", SqlDbType.VarChar, 128)  {Value = EMail},
               new SqlParameter("@phone", SqlDbType.VarChar, 25)  {Value = Phone},
               new SqlParameter("@fax", SqlDbType.VarChar,25)  {Value = Fax},
               new SqlParameter("@customerNr", SqlDbType.VarChar, 25)  {Value = CustomerNr},
               new SqlParameter("@mobile", SqlDbType.VarChar, 50)  {Value = Mobile},
               new SqlParameter("@association", SqlDbType.VarChar, 50)  {Value = Association},
               new SqlParameter("@department", SqlDbType.VarChar, 50)  {Value = Department},
               new SqlParameter("@postbox", SqlDbType.VarChar, 50)  {Value = PostBox}
           
            };
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure,"SHOP_SaveOrderAddress", objParam);
        }

        /// <summary>
        /// Writes the address as a contact through SHOP_SaveOrderNLContactAndCategories and returns
        /// the contact id that the procedure writes to its output parameter. The parameter set
        /// differs from Save: it sends CountryId rather than Country, SalutationId rather than
        /// Salutation, uses NVarChar for several fields, and adds the password, the language and
        /// two category ids taken from settings.
        /// </summary>
        public int SaveOrderNLContact(string password, int languageId)
        {
            SqlParameter[] objParam = new SqlParameter[21];
            objParam[0] = new SqlParameter("@fk_contacttype_id", SqlDbType.Int) { Value = ContactType};
            objParam[1] = new SqlParameter("@company", SqlDbType.NVarChar) { Value = Company };
            objParam[2] = new SqlParameter("@departement", SqlDbType.NVarChar, 50) { Value = Department };
            objParam[3] = new SqlParameter("@firstname", SqlDbType.NVarChar, 50) { Value = FirstName };
            objParam[4] = new SqlParameter("@surname", SqlDbType.NVarChar, 50) { Value = LastName };
            objParam[5] = new SqlParameter("@address_1", SqlDbType.NVarChar, 100) { Value = Address1 };
            objParam[6] = new SqlParameter("@postalcode", SqlDbType.VarChar, 50) { Value = PostalCode };
            objParam[7] = new SqlParameter("@postbox", SqlDbType.NVarChar, 50) { Value = PostBox };
            objParam[8] = new SqlParameter("@city", SqlDbType.VarChar, 50) { Value = City };
            objParam[9] = new SqlParameter("@countrycode", SqlDbType.Int) { Value = CountryId };
            objParam[10] = new SqlParameter("@email", SqlDbType.VarChar, 128) { Value = EMail };
            objParam[11] = new SqlParameter("@phone", SqlDbType.VarChar, 25) { Value = Phone };
            objParam[12] = new SqlParameter("@supplement1", SqlDbType.VarChar, 300) { Value = CustomerNr };
            objParam[13] = new SqlParameter("@subscribeToNewsletter", SqlDbType.Bit) {Value = subscribeToNewsletter};
            objParam[14] = new SqlParameter("@fk_salutation_id", SqlDbType.Int) {Value = SalutationId};
            objParam[15] = new SqlParameter("@fk_language_id", SqlDbType.Int) { Value = languageId };
            // int.Parse throws if either setting's text is not an integer, so both
            // SHOP_NewsletterCategory and SHOP_OriginCategory have to hold whole numbers before
            // this method can run.
            var newsletterCategory = int.Parse(Renmenex.ContentUpdate.Utility.GetSettingValue("SHOP_NewsletterCategory"));
            var originCategory = int.Parse(Renmenex.ContentUpdate.Utility.GetSettingValue("SHOP_OriginCategory"));
            objParam[16] = new SqlParameter("@SHOP_NewsletterCategory", SqlDbType.Int) { Value = newsletterCategory };
            objParam[17] = new SqlParameter("@SHOP_OriginCategory", SqlDbType.Int) { Value = originCategory };
            objParam[18] = new SqlParameter("@password", SqlDbType.VarChar, 50) { Value = password};
            // CustomerNr is sent twice, once as @supplement1 with a length of 300 and once as
            // @customerNr with a length of 50.
            objParam[19] = new SqlParameter("@customerNr", SqlDbType.VarChar, 50) { Value = CustomerNr};
            SqlParameter outputParam = new SqlParameter("@ContactID", SqlDbType.Int);
            outputParam.Direction = ParameterDirection.Output;
            objParam[20] = outputParam;
            //SaveOrderNLContactAndCategories
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveOrderNLContactAndCategories", objParam);
            
            // The cast needs the procedure to set @ContactID to an integer; a DBNull output value
            // would make the cast throw.
            return (Int32)outputParam.Value;
        }
        /// <summary>
        /// Load adrress from database
        /// </summary>
        public void Load()
        {
            // Reads the single address of OrderID with type AddressTypeID, so both properties have
            // to be set before the call, as GetBillingAndShippingAddress does.
            List<SqlParameter> paramList = new List<SqlParameter>()
            {
                new SqlParameter("OrderId", OrderID), new SqlParameter("AddressTypeId", AddressTypeID)
            };

            using (SqlDataReader addressdReader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, 
                       " SELECT orderaddress_id, order_id, addresstype_id, salutation, firstname, company, lastname, address_1, address_2, city, postalcode, country, email, phone, fax, customerNr,association, mobile \r\n\t\t\t" +
                       "FROM SHOP_ORDERADDRESS Where order_id = @OrderId AND addresstype_id = @AddressTypeID ", paramList.ToArray()))
            {
                // If no row exists the object keeps its current values; for a freshly built
                // instance that means empty strings and an ID of 0. ContactType, Department,
                // PostBox, CountryId, SalutationId and subscribeToNewsletter are not selected and
                // remain untouched.
                if (addressdReader.Read())
                {
                    ID = DBTools.ToInt32(addressdReader["orderaddress_id"]);
                    OrderID = DBTools.ToInt32(addressdReader["order_id"]);
                    AddressTypeID = DBTools.ToInt32(addressdReader["addresstype_id"]);
                    Salutation = DBTools.ToString(addressdReader["salutation"]);
                    FirstName = DBTools.ToString(addressdReader["firstname"]);
                    LastName = DBTools.ToString(addressdReader["lastname"]);
                    Company = DBTools.ToString(addressdReader["company"]);
                    Address1 = DBTools.ToString(addressdReader["address_1"]);
                    Address2 = DBTools.ToString(addressdReader["address_2"]);
                    PostalCode = DBTools.ToString(addressdReader["postalCode"]);
                    City = DBTools.ToString(addressdReader["city"]);
                    Country = DBTools.ToString(addressdReader["Country"]);
                    EMail = DBTools.ToString(addressdReader["email"]);
                    Phone = DBTools.ToString(addressdReader["phone"]);
                    Fax = DBTools.ToString(addressdReader["fax"]);
                    CustomerNr = DBTools.ToString(addressdReader["CustomerNr"]);
                    Association = DBTools.ToString(addressdReader["association"]);
                    Mobile = DBTools.ToString(addressdReader["mobile"]);
                }
            }
        }

        /// <summary>
        /// Liefert die zuletzt erfassten Addressdaten des ContaktObjekts zurück welches mitgegeben wird.
        /// Wurden bereits Addressen einem Context zugewiesen, und können diese verwendet werden.
        /// Ansonsten liefert die Kontakt Addresse zurück, falls keine Shop-Adresse existiert
        /// </summary>
        /// <param name="contactId">Contact-Id</param>
        /// <param name="addressTyp">Typ von Addresse (0 = BillingAddresse, 1 = DeliveryAddresse)</param>
        public static OrderAddress GetAddress(int contactId, int? addressTyp)
        {
            // Types 0 (billing) and 1 (shipping) look up the contact's latest order address of
            // that type and fall back to the contact record when none exists. For example,
            // GetAddress(42, 1) returns the newest shipping address from contact 42's orders,
            // while GetAddress(42, null) or GetAddress(42, 2) goes straight to the contact.
            if (addressTyp.HasValue && (addressTyp.Value == 0 || addressTyp.Value == 1)) //Typ der Shop-Addresse bekannt (Billing oder Delivery Address)
                return LoadLatestOrderAddress(contactId, addressTyp.Value) ?? new OrderAddress(new Renmenex.Contact.Contact(contactId.ToString(CultureInfo.InvariantCulture)));

            // The contact id is formatted with the invariant culture because the Contact
            // constructor used here takes the id as a string.
            return new OrderAddress(new Renmenex.Contact.Contact(contactId.ToString(CultureInfo.InvariantCulture)));
        }

        /// <summary>
        /// Returns null rather than an empty address when the contact has no order address of this
        /// type, and GetAddress relies on that null to trigger its fallback.
        /// </summary>
        private static OrderAddress LoadLatestOrderAddress(int contactId, int addressType)
        {
            OrderAddress result = null;
            SqlParameter[] objParam =
                new[]
                    {
                        new SqlParameter("AddressType", addressType),
                        new SqlParameter("ContactId", contactId)
                    };

            // The join on SHOP_ORDER links each address to the contact who placed the order, and
            // sorting by orderaddress_id descending puts the highest id first, so reading one row
            // picks that address.
            using (SqlDataReader addressdReader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text,
                  " \r\n\t\t\t\tSELECT        SHOP_ORDERADDRESS.orderaddress_id, SHOP_ORDERADDRESS.order_id, SHOP_ORDERADDRESS.addresstype_id, SHOP_ORDERADDRESS.salutation, \r\n\t\t\t\t\t\t\t\t\t\t SHOP_ORDERADDRESS.firstname, SHOP_ORDERADDRESS.company, SHOP_ORDERADDRESS.lastname, SHOP_ORDERADDRESS.address_1, \r\n\t\t\t\t\t\t\t\t\t\t SHOP_ORDERADDRESS.address_2, SHOP_ORDERADDRESS.city, SHOP_ORDERADDRESS.postalcode, SHOP_ORDERADDRESS.country, \r\n\t\t\t\t\t\t\t\t\t\t SHOP_ORDERADDRESS.email, SHOP_ORDERADDRESS.phone, SHOP_ORDERADDRESS.fax, SHOP_ORDERADDRESS.customerNr, \r\n\t\t\t\t\t\t\t\t\t\t SHOP_ORDERADDRESS.association, SHOP_ORDERADDRESS.mobile\r\n\t\t\t\tFROM            SHOP_ORDERADDRESS INNER JOIN\r\n\t\t\t\t\t\t\t\t\t\t SHOP_ORDER ON SHOP_ORDERADDRESS.order_id = SHOP_ORDER.order_id\r\n\t\t\t\tWHERE        (SHOP_ORDERADDRESS.addresstype_id = @AddressType) AND (SHOP_ORDER.contact_id = @ContactId)\r\n\t\t\t\tORDER BY SHOP_ORDERADDRESS.orderaddress_id DESC",
                  objParam))
            {
                // Only the first row is read; any older addresses of the same type are ignored.
                if (addressdReader.Read())
                {
                    result = new OrderAddress
                                 {
                                     ID = DBTools.ToInt32(addressdReader["orderaddress_id"]),
                                     OrderID = DBTools.ToInt32(addressdReader["order_id"]),
                                     AddressTypeID = DBTools.ToInt32(addressdReader["addresstype_id"]),
                                     Salutation = DBTools.ToString(addressdReader["salutation"]),
                                     FirstName = DBTools.ToString(addressdReader["firstname"]),
                                     LastName = DBTools.ToString(addressdReader["lastname"]),
                                     Company = DBTools.ToString(addressdReader["company"]),
                                     Address1 = DBTools.ToString(addressdReader["address_1"]),
                                     Address2 = DBTools.ToString(addressdReader["address_2"]),
                                     PostalCode = DBTools.ToString(addressdReader["postalCode"]),
                                     City = DBTools.ToString(addressdReader["city"]),
                                     Country = DBTools.ToString(addressdReader["Country"]),
                                     EMail = DBTools.ToString(addressdReader["email"]),
                                     Phone = DBTools.ToString(addressdReader["phone"]),
                                     Fax = DBTools.ToString(addressdReader["fax"]),
                                     CustomerNr = DBTools.ToString(addressdReader["CustomerNr"]),
                                     Association = DBTools.ToString(addressdReader["association"]),
                                     Mobile = DBTools.ToString(addressdReader["mobile"])                                 
                                 };
                }
            }
            // null when no address of this type exists for any of the contact's orders.
            return result;
        }

        /// <summary>
        /// Always returns two entries, billing first and shipping second, and never null ones. An
        /// address missing in the database comes back with empty strings, an ID of 0 and the
        /// OrderID and AddressTypeID that were requested.
        /// </summary>
        public static List<OrderAddress> GetBillingAndShippingAddress(int orderId)
        {
            List<OrderAddress> returnValue = new List<OrderAddress>();
            // The enum values (Billing = 0, Shipping = 1) are what Load compares against the
            // addresstype_id column.
            OrderAddress billingAddress = new OrderAddress() {OrderID = orderId, AddressTypeID = (int) OrderAddress_Type.Billing};
            billingAddress.Load();
            OrderAddress shippingAddress = new OrderAddress() {OrderID = orderId, AddressTypeID = (int) OrderAddress_Type.Shipping};
            shippingAddress.Load();
            returnValue.Add(billingAddress);
            returnValue.Add(shippingAddress);
            return returnValue;
        }

        /// <summary>
        /// Returns every address row of the order, or an empty list when there is none. Sorting by
        /// addresstype_id puts billing (0) before shipping (1) before NLContact (2) when those
        /// types are present.
        /// </summary>
        public static List<OrderAddress> GetAllAddresses(int orderId)
        {
            List<OrderAddress> returnValue = new List<OrderAddress>();
            SqlParameter[] objParam = new SqlParameter[1] { new SqlParameter("orderId", orderId) };

            // Selects the same columns as Load, so the same six properties are left at their
            // constructor defaults on each returned address.
            using (SqlDataReader addressdReader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, @" SELECT orderaddress_id, order_id, addresstype_id, salutation, firstname, company, lastname,
                                        address_1, address_2, city, postalcode, country, email, phone, fax, customerNr,association, mobile 
			                            FROM SHOP_ORDERADDRESS Where order_id = @OrderId
                                        ORDER BY addresstype_id", objParam))
            {
                // Each row becomes a new OrderAddress built with the parameterless constructor, so
                // columns that are not read stay empty or null.
                while (addressdReader.Read())
                {
                    OrderAddress address = new OrderAddress();
                    address.ID = DBTools.ToInt32(addressdReader["orderaddress_id"]);
                    address.OrderID = DBTools.ToInt32(addressdReader["order_id"]);
                    address.AddressTypeID = DBTools.ToInt32(addressdReader["addresstype_id"]);
                    address.Salutation = DBTools.ToString(addressdReader["salutation"]);
                    address.FirstName = DBTools.ToString(addressdReader["firstname"]);
                    address.LastName = DBTools.ToString(addressdReader["lastname"]);
                    address.Company = DBTools.ToString(addressdReader["company"]);
                    address.Address1 = DBTools.ToString(addressdReader["address_1"]);
                    address.Address2 = DBTools.ToString(addressdReader["address_2"]);
                    address.PostalCode = DBTools.ToString(addressdReader["postalCode"]);
                    address.City = DBTools.ToString(addressdReader["city"]);
                    address.Country = DBTools.ToString(addressdReader["Country"]);
                    address.EMail = DBTools.ToString(addressdReader["email"]);
                    address.Phone = DBTools.ToString(addressdReader["phone"]);
                    address.Fax = DBTools.ToString(addressdReader["fax"]);
                    address.CustomerNr = DBTools.ToString(addressdReader["CustomerNr"]);
                    address.Association = DBTools.ToString(addressdReader["association"]);
                    address.Mobile = DBTools.ToString(addressdReader["mobile"]);
                    returnValue.Add(address);
                }
            }
            return returnValue;
        }

        /// <summary>
        /// Copies each of the 24 properties into a new instance. The strings are immutable, so
        /// changing a field on the clone never affects the original.
        /// </summary>
        public OrderAddress Clone()
        {
            OrderAddress clone = new OrderAddress();
            clone.ID = ID;
            clone.OrderID = OrderID;
            clone.AddressTypeID = AddressTypeID;
            clone.Salutation = Salutation;
            clone.FirstName = FirstName;
            clone.LastName = LastName;
            clone.Company = Company;
            clone.Address1 = Address1;
            clone.Address2 = Address2;
            clone.PostalCode = PostalCode;
            clone.City = City;
            clone.EMail = EMail;
            clone.Phone = Phone;
            clone.Fax = Fax;
            clone.CustomerNr = CustomerNr;
            clone.Country = Country;
            clone.Association = Association;
            clone.Mobile = Mobile;
            clone.ContactType = ContactType;
            clone.Department = Department;
            clone.PostBox = PostBox;
            clone.CountryId = CountryId;
            clone.SalutationId = SalutationId;
            clone.subscribeToNewsletter = subscribeToNewsletter;
            return clone;
        }

        #region "Properties"
        /// <summary>
        /// Billing is 0 and Shipping is 1 even though Shipping is listed first; GetAddress and the
        /// address queries use these numbers as addresstype_id.
        /// </summary>
        public enum OrderAddress_Type
        {
            Shipping = 1,
            Billing = 0,
            NLContact = 2
        }
        #endregion
    }

    /// <summary>
    /// One order status in one language, with static methods that load, add and update status rows
    /// through stored procedures.
    /// </summary>
    public class OrderStatus
    {
        public enum OrderStatusType
        {
            New = 0,
            Shipped = 1,
            PaymentPending = 2,
            Paid = 3
        }

        public int? id { get; set; }

        public string name { get; set; }

        public bool active { get; set; }

        /// <summary>
        /// A name counts as valid when it is non-empty and has at most 50 characters, so "" and a
        /// 51-character name are both rejected. AddNewStatus and UpdateStatus throw on an invalid
        /// status before touching the database.
        /// </summary>
        public bool IsValid()
        {
            return !string.IsNullOrEmpty(name) && name.Length <= 50;
        }

        /// <summary>
        /// Returns the statuses that the procedure reports as active in the given language, in the
        /// order the procedure returns them.
        /// </summary>
        public static List<OrderStatus> LoadActiveStatuses(int languageId)
        {
            List<OrderStatus> result = new List<OrderStatus>();
            using (SqlDataReader rdr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.StoredProcedure,
                "udsp_CU_LoadActiveShopOrderStatuses", new SqlParameter("@language_id", languageId)))
            {
                while (rdr.Read())
                {
                    // Only id and name are read here, so active stays at its default of false on
                    // these items even though the list holds active statuses.
                    result.Add(new OrderStatus()
                    {
                        id = Convert.ToInt32(rdr["id"]),
                        name = rdr["name"].ToString(),
                    });
                }
            }
            return result;
        }

        public static List<OrderStatus> LoadAllStatuses(int languageId)
        {
            List<OrderStatus> result = new List<OrderStatus>();
            using (SqlDataReader rdr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.StoredProcedure,
                "udsp_CU_LoadAllShopOrderStatuses", new SqlParameter("@language_id", languageId)))
            {
                while (rdr.Read())
                {
                    result.Add(new OrderStatus()
                    {
                        id = Convert.ToInt32(rdr["id"]),
                        name = rdr["name"].ToString(),
                        active = Convert.ToBoolean(rdr["active"])
                    });
                }
            }
            return result;
        }

        public static int AddNewStatus(OrderStatus status, int languageId)
        {
            if (!status.IsValid())
            {
                throw new Exception("Invalid status.");
            }

            // The output parameter has no value until ExecuteNonQuery returns, so it is read only
            // after that call.
            var newIdParam = new SqlParameter("@id", SqlDbType.Int) { Direction = ParameterDirection.Output };
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "udsp_CU_AddNewOrderStatus",
                new SqlParameter("@languageId", languageId), new SqlParameter("@name", status.name),
                new SqlParameter("@active", status.active), newIdParam);

            return Convert.ToInt32(newIdParam.Value);
        }

        /// <summary>
        /// Identifies the row by status.id; a null id boxes to null, which ADO.NET sends as a
        /// parameter that was not supplied.
        /// </summary>
        public static void UpdateStatus(OrderStatus status, int languageId)
        {
            if (!status.IsValid())
            {
                throw new Exception("Invalid status.");
            }

            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "udsp_CU_UpdateOrderStatus",
                new SqlParameter("@languageId", languageId), new SqlParameter("@name", status.name),
                new SqlParameter("@active", status.active), new SqlParameter("@id", status.id));
        }


        /// <summary>
        /// Moves every order that has this status to newStatusForExistingOrders and then updates
        /// the status itself, both in one ambient transaction. The id has to be present because it
        /// names the status whose orders are moved.
        /// </summary>
        public static void UpdateStatusAndExistingOrders(OrderStatus status, int languageId, int newStatusForExistingOrders, int userId)
        {
            if (!status.id.HasValue)
            {
                throw new Exception("Order status cannot be null.");
            }

            // Both database calls inside this scope join the same transaction; if either throws,
            // Complete is never reached and disposing the scope rolls back both changes.
            using (TransactionScope tran = new TransactionScope())
            {
                // The orders are moved before UpdateStatus validates the name, so an invalid name
                // throws inside the scope and also undoes this exchange.
                Order.ExchangeOrderStatus(status.id.Value, newStatusForExistingOrders, userId);
                UpdateStatus(status, languageId);
                tran.Complete();
            }
        }
    }

    /// <summary>
    /// One line of an order. It extends Product so that catalogue pricing data (base price,
    /// promotion, quantity prices and tax rate) is available when recalculating the line.
    /// </summary>
    public class OrderProduct : Product
    {
        /// <summary>
        /// Declares its own ID and Price, which hide the inherited ones: ID is the order line's
        /// order_product_id, while the catalogue product id lives in ProductID.
        /// </summary>
        public int ID { get; set; }
        public int OrderID { get; set; }
        public int Quantity { get; set; }
        public string ProductNr { get; set; }
        public string Serial { get; set; }
        public string Licence { get; set; }
        public string Comment { get; set; }

        /// <summary>
        /// Reads and writes the inherited Product.ID, which the ID declared in this class hides.
        /// </summary>
        public int ProductID
        {
            get { return base.ID; }
            set { base.ID = value; }
        }
        public string Attribute { get; set; }
        public string Attribute2 { get; set; }
        public string Attribute3 { get; set; }
        public double Price { get; set; }
        public string PriceOrderProductFormat
        {
            // The custom format uses the current culture's separators and optional digits before
            // the decimal point, so 1234.5 becomes "1,234.50" in an English culture and 0.5
            // becomes ".50" with no leading zero.
            get { return Price.ToString("###,###,###.00"); }
        }

        public double Total { get; set; }
        public string TotalFormat
        {
            get { return Total.ToString("###,###,###.00"); }
        }

        public double TotalInclTax { get; set; }
        public string TotalInclTaxFormat
        {
            get { return TotalInclTax.ToString("###,###,###.00"); }
        }
        /// <summary>
        /// Writes serial, licence, comment, status and the three stored amounts of this line by
        /// order_product_id. Quantity is not written here; SetQuantity handles it.
        /// </summary>
        public void UpdateProduct()
        {
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "UPDATE SHOP_ORDER_PRODUCT " +
                "SET  serial=@Serial, licence=@License, comment=@Comment, " +
                "status=@Status, price = @Price, total = @Total, taxtotal= @TaxTotal " +
                "WHERE order_product_id = @OrderProductId ",
                new SqlParameter("Serial", Serial),
                new SqlParameter("License", Licence),
                 new SqlParameter("Comment", Comment),
                new SqlParameter("Status", Status),
                new SqlParameter("Price", Price),
                new SqlParameter("Total", Total),
                new SqlParameter("TaxTotal", TotalInclTax),
                new SqlParameter("OrderProductId", ID)
                );
        }
        /// <summary>
        /// Picks the unit price, recalculates the line and stores quantity, price, total and tax
        /// total. The price starts at the catalogue price, is replaced by the promotion price when
        /// Promotion is set, and is then replaced again by each quantity tier the quantity reaches.
        /// </summary>
        public void SetQuantity(int quantity)
        {
            Quantity = quantity;
            Price = base.Price;
            if (Promotion)
            {
                Price = PromotionPrice;
            }
            // Every tier with p.Quantity <= quantity overwrites Price, so the last matching tier
            // in list order wins and tiers take precedence over the promotion price. With tiers 5
            // at 9.00 and 10 at 8.00 in that order, a quantity of 12 ends at 8.00.
            foreach (QuantityPrice p in base.QuantityPrices)
            {
                if (quantity >= p.Quantity)
                {
                    Price = p.Price;
                }
            }
            // Continuing the example, 8.00 times 12 gives a Total of 96.00.
            Total = Price * quantity;
            // TaxRate is a percentage, so with a TaxRate of 8 the tax total is 96 * 108 / 100 =
            // 103.68.
            TotalInclTax = Total * (100 + TaxRate) / 100;
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "UPDATE SHOP_ORDER_PRODUCT " +
                "SET quantity = @Quantity, price = @Price, total = @Total, taxtotal= @TaxTotal " +
                "WHERE order_product_id = @OrderProductId ",
                new SqlParameter("Quantity", quantity.ToString()),
                new SqlParameter("Price", Price),
                new SqlParameter("Total", Total),
                new SqlParameter("TaxTotal", TotalInclTax),
                new SqlParameter("OrderProductId", ID)
                );
        }
        /// <summary>
        /// Keeps the row and only sets its status to 99.
        /// </summary>
        public void DeleteProduct()
        {
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "UPDATE SHOP_ORDER_PRODUCT " +
                "SET status = 99 WHERE order_product_id = @ProductId ",
                new SqlParameter("ProductId", ID)
                );

        }

        /// <summary>
        /// Builds a new Order from OrderID on every call, so repeated calls return separate
        /// instances.
        /// </summary>
        public Order GetOrder()
        {
            return new Order(OrderID);
        }
        public OrderProduct()
        {
        }
    }

    /// <summary>
    /// Collection class for OrderProduct objects
    /// </summary>
    public  class OrderProducts : CollectionBase
    {
        /// <summary>
        ///  Indexer method for OrderProduct Collection Class
        /// </summary>
        public OrderProduct this[int index]
        {
            get
            {
                // The cast holds because Add and this setter accept only OrderProduct values.
                return ((OrderProduct)(List[index]));
            }
            set
            {
                List[index] = value;
            }
        }
        /// <summary>
        /// Method to Add OrderProducts to collection
        /// </summary>
        /// <param name="orderproduct">Instance of OrderProduct</param>
        public void Add(OrderProduct orderproduct)
        {
            // Appends through CollectionBase.List, which also enforces the base class's add hooks.
            List.Add(orderproduct);
        }
    }
    /// <summary>
    /// Collection class for Orders objects
    /// </summary>
    public  class Orders : CollectionBase
    {
        /// <summary>
        /// Starts both sort fields as empty strings because Search compares them with "" to decide
        /// whether to add ORDER BY.
        /// </summary>
        public Orders()
        {
            SortDirection = "";
            SortExpression = "";
        }
        /// <summary>
        ///  Indexer method for Order Collection Class
        /// </summary>
        public Order this[int index]
        {
            get
            {
                return ((Order)(List[index]));
            }
            set
            {
                List[index] = value;
            }
        }
        /// <summary>
        /// Method to Add Orders to collection
        /// </summary>
        /// <param name="order">Instance of Order</param>
        public void Add(Order order)
        {
            List.Add(order);
        }

        /// <summary>
        /// Both sort values can be set from outside but read only inside this class and derived
        /// classes. They are pasted into the ORDER BY clause as text, so they hold column names and
        /// "ASC" or "DESC" rather than parameter values.
        /// </summary>
        public string SortExpression { protected get; set; }
        public string SortDirection { protected get; set; }
        /// <summary>
        /// Appends matching orders to this collection without clearing it first, so calling Search
        /// twice on one instance adds the results twice. The search string is used as the body of
        /// the WHERE clause, so callers pass SQL predicate text and use "" for no filter.
        /// </summary>
        public void Search(string searchString)
        {

            string strSql = "SELECT order_id, orderNr, contact_id, orderDate, status, payment_id, created," +
                "guid, registered, differentAddress, deliveryDate," +
                "ccardCompany, ccardNr, ccardExpires, ccardOwner, specialField1, comment " +
                "FROM SHOP_ORDER ";
            // The check is against "" only, so a null searchString would still add " WHERE " with
            // nothing after it; callers pass an empty string when they want no filter.
            if (searchString != "")
            {
                strSql = strSql + " WHERE " + searchString + "";
            }
            // Without a sort expression the rows come back in whatever order the database returns;
            // SortDirection is added only together with a sort expression.
            if (SortExpression != "")
            {
                strSql = strSql + " ORDER BY " + SortExpression + " " + SortDirection;
            }
            using (SqlDataReader ordersDatareader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql))
            {
                // Each row becomes an Order built by object initialiser, with the credit card and
                // comment columns copied as strings.
                while (ordersDatareader.Read())
                {
                    Order order = new Order
                                      {
                                          OrderID = DBTools.ToInt32(ordersDatareader["order_id"]),
                                          OrderNr = DBTools.ToInt32(ordersDatareader["orderNr"]),
                                          ContactID = DBTools.ToInt32(ordersDatareader["contact_id"]),
                                          OrderDate = DBTools.ToString(ordersDatareader["orderDate"]),
                                          Status = DBTools.ToInt32(ordersDatareader["status"]),
                                          PaymentID = DBTools.ToInt32(ordersDatareader["payment_id"]),
                                          Registered = DBTools.ToBoolean(ordersDatareader["registered"]),
                                          Created = DBTools.ToString(ordersDatareader["created"]),
                                          GUID = DBTools.ToString(ordersDatareader["guid"]),
                                          DeliveryDate = DBTools.ToString(ordersDatareader["deliveryDate"]),
                                          DifferentAddress = DBTools.ToBoolean(ordersDatareader["differentAddress"]),
                                          CCardCompany = DBTools.ToString(ordersDatareader["ccardCompany"]),
                                          CCardNr = DBTools.ToString(ordersDatareader["ccardNr"]),
                                          CCardExpires = DBTools.ToString(ordersDatareader["ccardExpires"]),
                                          CCardOwner = DBTools.ToString(ordersDatareader["ccardOwner"]),
                                          SpecialField1 = DBTools.ToString(ordersDatareader["specialField1"]),
                                          Comment = DBTools.ToString(ordersDatareader["comment"])
                                      };
                    Add(order);
                }
            }
        }

    }

    /// <summary>
    /// Carries one page of orders together with a flag telling whether this page is the last one
    /// available.
    /// </summary>
    public class PagedOrderListResultDTO
    {
        public bool IsLastPossibleResultList { get; set; }
        public List<Order> Orders { get; set; }
    }
}
