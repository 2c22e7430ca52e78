/*
 * Models one contact row of NL_Contact as a mutable object whose fields are mostly strings, and
 * loads, searches, inserts and updates that row through the DB helper and stored procedures.
 * Loading goes through Load, which sets ContactID and a status and then calls Search. Search
 * builds a WHERE clause and fills the fields through fillFields only when exactly one row matches;
 * zero matches leave ContactID as "" and several leave it as "0". Save picks Update or AddNew
 * depending on whether ContactID is set, and both build their parameters with fillParams. Changes
 * are also written to the _CUB_log_NL_CONTACT history table, where pending new contacts, mutations
 * and deletion requests wait under fixed fk_contact_id values until an approve, accept or reject
 * method rewrites them. A ModificationVersion kept in the web session links consecutive history
 * writes for the same contact.
 */
namespace Renmenex.Contact {
    using System;
    using System.Text;
    using System.Data;
    using System.Data.SqlClient;
    using System.IO;
    using System.Collections;
    using System.Collections.Generic;
    using Microsoft.ApplicationBlocks.Data;
    using Renmenex.Utility;
    using Renmenex.ContentUpdate;
    
    
    /// <summary>
    /// Marked serializable, so every instance field, including the cached lookup strings, the
    /// loaded DataSet and oldContactCopy, belongs to the serialized state; only SQLString is
    /// excluded, through its NonSerialized attribute. The class mixes plain data fields with
    /// properties whose getters query the database on each read (Code, Country, Salutation, Title
    /// and similar), so reading a property can cost a database round trip.
    /// </summary>
    [System.SerializableAttribute()]
    [System.CLSCompliantAttribute(true)]
    public class Contact
    {
        /// <summary>
        /// Holds the helper whose SplitStringWhere builds the multi-word conditions used by
        /// SearchString, MakeCondition and ProductContact; every instance creates its own helper.
        /// </summary>
        private Utility UtilityClass = new Utility();	
        /// <summary>
        /// Backing fields for the localized lookup properties further down. Each getter overwrites
        /// its field with a fresh query result on every read, so these fields never serve as a
        /// cache between reads; they only keep the last value, and Clear resets the string ones to
        /// "".
        /// </summary>
        private bool mSalutationLongName = false;
		private string mEmail;
		private string mContactStatus;
        private string mCode;
        private string mSalutation;
        private string mSalutationLong;
        private string mSalutationText;
        private string mSalutationLongText;
		private string mTitle;
		private System.Data.DataSet mOffertList;
        private Topics mTopics;
        /// <summary>
        /// Set by Save(bool) to record which path the last save took: Updated for an existing
        /// ContactID, Inserted for a new row. Nothing in this class reads them back, and neither is
        /// set when Save returns early because NotUpdate is on.
        /// </summary>
        public bool Updated = false;
        public bool Inserted = false;

        /// <summary>
        /// Receives the SQL text built by SearchField, SearchByEmail, SearchUpdateField, the
        /// SelectWhere methods, ObligatoryWebFieldsDS, searchContactMedia and EditSearchEmployee,
        /// so callers can inspect the last query. Its NonSerialized attribute leaves it out of the
        /// serialized state.
        /// </summary>
        [NonSerialized]
        public string SQLString;

        /// <summary>
        /// Static, so one ContactLog with its data-access object is shared by every Contact
        /// instance and by all threads; it is created when the type is first initialized.
        /// </summary>
        public static ContactLog contactLog = new ContactLog(new ContactLogDataAccess());

        #region Contact History Things

        /// <summary>
        /// Simulierung der Transaktion für das Ersetzen des Hauptkontaktes und den Beziehungen dazu:
        /// So lange false bleiben:
        /// Für die Ersetzung eines alten Hauptkontaktes bleiben Datensätze in der Historietabelle mit fk_contact_id = -5 aber sie sind nicht änderungsanträge
        /// </summary>
        public static readonly string NewContactRequestIDToUse = "-5";

        /// <summary>
        /// fk_contact_id value under which CreateContactMutationRequest files mutation requests in
        /// the history table; GetUnapprovedContactMutationsFromHistory selects exactly the entries
        /// with this value and IsChangeRequest = 1.
        /// </summary>
        public static readonly string NewMutatedContactRequestIDToUse = "-44";

        /// <summary>
        /// Written into fk_contact_id by UpdateContactRequestInHistoryAsRejected. Because the
        /// pending lists select entries by -5 or -44, moving a rejected entry to -1 removes it from
        /// those lists while the row itself stays in the table.
        /// </summary>
        public static readonly int RejectedContactRequestIDToUse = -1;

        /// <summary>
        /// Snapshot taken by Search right after a single-row load when NotOverwriteExistValue is
        /// on. fillParams then compares each outgoing value with this copy and keeps the stored
        /// value where the copy has one. Without a successful Search in that mode it stays null and
        /// fillParams sends the current values unchanged.
        /// </summary>
        private Contact oldContactCopy;

        /// <summary>
        /// Status_Change_Date.
        /// </summary>
        public DateTime Status_Change_Date { get; private set; }

        /// <summary>
        /// Voll qualifizierten Kontaktversion enthalten.
        /// </summary>
        public string Version { get; private set; }

        #endregion

        /// <summary>
        /// Is the person an business partner?
        /// </summary>
        public bool Partner { get; set; }
        /// <summary>
        /// Is this contact just for testing purpose?
        /// </summary>
        public bool TestRecipient { get; set; }

        /// <summary>
        /// Accumulates error texts from HandleCategoriesTopicsSubscritionByCategoryTopicId. New
        /// messages are appended and nothing in this class clears it, so it can grow over several
        /// calls on the same instance.
        /// </summary>
        private string gsErrorMeassage;

        #region Properties

        /// <summary>
        /// Must be true before Load or Search runs, because the oldContactCopy snapshot is only
        /// taken inside Search. When set, fillParams keeps stored non-empty values and stored
        /// non-zero ids in place of the values in this object.
        /// </summary>
        public bool NotOverwriteExistValue { get; set; }
        /// <summary>
        /// When true, Save(bool) returns before updating an existing contact and leaves Updated and
        /// Inserted as they were. Save() still regenerates the contact hash afterwards. Inserting a
        /// new contact is not affected.
        /// </summary>
        public bool NotUpdate { get; set; }

        /// <summary>
        /// get or set call SQL db connection String
        /// </summary>
        public string Connection { get; set; }

        /// <summary>
        /// Contact_id
        /// </summary>
        public string ContactID { get; private set; }
        /// <summary>
        /// fk_contacttype_id
        /// </summary>
        public string ContactTypeID { get; set; }
        /// <summary>
        /// fk_salutation_id
        /// </summary>
        public string SalutationID { get; set; }
        /// <summary>
        /// fk_salutationLong
        /// </summary>
        public string SalutationLongID { get; set; }
        /// <summary>
        /// fk_title_id
        /// </summary>
        public string TitleID { get; set; }
        /// <summary>
        /// Firstname
        /// </summary>
        public string FirstName { get; set; }
        /// <summary>
        /// Surname
        /// </summary>
        public string SurName { get; set; }
        /// <summary>
        /// Address_1
        /// </summary>
        public string Address1 { get; set; }
        /// <summary>
        /// Address_2
        /// </summary>
        public string Address2 { get; set; }
        /// <summary>
        /// Postbox
        /// </summary>
        public string PostBox { get; set; }
        /// <summary>
        /// Postalcode
        /// </summary>
        public string PostalCode { get; set; }
        /// <summary>
        /// City
        /// </summary>
        public string City { get; set; }
        /// <summary>
        /// Region
        /// </summary>
        public string Region { get; set; }
        /// <summary>
        /// CountryCode
        /// </summary>
        public string CountryCode { get; set; }
        /// <summary>
        /// Email
        /// </summary>
        public string Email
        {
            // Returns the field as stored; fillFields and Clear write mEmail directly, so a loaded
            // address is not trimmed by the setter.
            get { return mEmail; }
            set { if (value != null) mEmail = value.Trim(); else mEmail = ""; }
        }

        /// <summary>
        /// DateOfBirth
        /// </summary>
        public string DateOfBirth { get; set; }
        /// <summary>
        /// fk_sex_id
        /// </summary>
        public string SexID { get; set; }
        /// <summary>
        /// fk_maritalstatus_id
        /// </summary>
        public string MaritalStatusID { get; set; }
        /// <summary>
        /// fk_language_id
        /// </summary>
        public string LanguageID { get; set; }
        /// <summary>
        /// Password
        /// </summary>
        public string Password { get; set; }
        /// <summary>
        /// Phone
        /// </summary>
        public string Phone { get; set; }
        /// <summary>
        /// Phone_company
        /// </summary>
        public string PhoneCompany { get; set; }
        /// <summary>
        /// Fax
        /// </summary>
        public string Fax { get; set; }
        /// <summary>
        /// Mobile
        /// </summary>
        public string Mobile { get; set; }
        /// <summary>
        /// Web
        /// </summary>
        public string Web { get; set; }
        /// <summary>
        /// Company
        /// </summary>
        public string Company { get; set; }
        /// <summary>
        /// Company_formation
        /// </summary>
        public string CompanyFormation { get; set; }
        /// <summary>
        /// fk_position_id
        /// </summary>
        public string PositionID { get; set; }
        /// <summary>
        /// fk_job_id
        /// </summary>
        public string JobID { get; set; }
        /// <summary>
        /// fk_branch_id
        /// </summary>
        public string BranchID { get; set; }
        /// <summary>
        /// fk_departement_id
        /// </summary>
        public string DepartementID { get; set; }
        /// <summary>
        /// fk_employee-id
        /// </summary>
        public string EmployeeID { get; set; }
        /// <summary>
        /// fk_contactstatus_id
        /// </summary>
        public string ContactStatus
        {
            get
            {
                // Returns the raw status text. Clear, Load, fillFields and
                // GetChangeRequestForContact write mContactStatus directly and so bypass the
                // timestamp logic in the setter.
                return mContactStatus;
            }

            set
            {
                // Only a real change moves Status_Change_Date to the current local time. Assigning
                // the same value again keeps the earlier date, which fillParams later sends as
                // @status_change_date.
                if (this.mContactStatus != value)
                    this.Status_Change_Date = System.DateTime.Now;
                mContactStatus = value;
            }
        }
        /// <summary>
        /// fk_mailformat_id
        /// </summary>
        public string MailFormatID { get; set; }
        /// <summary>
        /// fk_last_user_id
        /// </summary>
        public string LastUserID { get; set; }
        /// <summary>
        /// last_user_date
        /// </summary>
        public string LastUserDate { get; private set; }
        /// <summary>
        /// Bounce counter
        /// </summary>
        public string BounceCounter { get; set; }
        /// <summary>
        /// comment
        /// </summary>
        public string Comment { get; set; }
        /// <summary>
        /// source
        /// </summary>
        public string Source { get; set; }
        /// <summary>
        /// subscriber_date
        /// </summary>
        public string SubscriberDate { get; private set; }
        /// <summary>
        /// code
        /// </summary>
        public string Code
        {
            get
            {
                // For any other status the code is re-read from the database on each access, so a
                // value set locally but not yet saved is replaced here by the stored one.
                if (mContactStatus == "100") return mCode; // a search contact's status criterion, as set
                try
                {
                    // An empty ContactID is sent as 0. When no row matches, ExecuteScalar gives no
                    // object, ToString throws and the catch below turns that into "". So for an
                    // unsaved contact the getter returns "" and also clears mCode, which
                    // GetContactHash reads directly.
                    mCode = DB.ExecuteScalar("Select code From NL_Contact Where contact_id = " + (String.IsNullOrEmpty(this.ContactID) ? "0" : this.ContactID)).ToString();
                }
                catch
                {
                    mCode = "";
                }
                return mCode;
            }
            set
            {
                // The new value is accepted only when the contact has no stored code yet, or when
                // the status is "100". Example: a saved contact whose row holds code "k3x9"
                // ignores Code = "abc" silently, and mCode keeps its previous content.
                String vCode = String.Empty;
                try
                {
                    // With an id, the stored code is looked up by contact_id; without one, the
                    // first contact with the same email is used, so a new object that uses an
                    // existing address also cannot overwrite that contact's code. Rows with status
                    // 99 are ignored in both lookups.
                    if (!String.IsNullOrEmpty(this.ContactID))
                    {
                        vCode = DB.ExecuteScalar("Select code From NL_Contact Where fk_contactstatus_id <> 99 AND contact_id = " + (String.IsNullOrEmpty(this.ContactID) ? "0" : this.ContactID)).ToString();
                    }
                    else
                    {
                        if (!String.IsNullOrEmpty(this.mEmail))
                        {
                            vCode = DB.ExecuteScalar("Select top 1 code From NL_Contact Where fk_contactstatus_id <> 99 AND email = @email", new SqlParameter("@email", this.mEmail)).ToString();
                        }
                    }
                }
                catch (Exception)
                {
                    // A lookup failure, including the missing-row case where ToString is called on
                    // no object, counts as "no stored code", which lets the assignment through.
                    vCode = String.Empty;
                }

                if (String.IsNullOrEmpty(vCode) || mContactStatus == "100")
                {
                    this.mCode = value;
                }
            }   
        }
        /// <summary>
        /// DE: Liefert das Country
        /// </summary>
        public string Country
        {
            get
            {
                try
                {
                    // Both ids go into the SQL text unquoted. An empty LanguageID or CountryCode
                    // yields invalid SQL, which throws and is caught, so the property returns ""
                    // in that case as well as when the country has no entry in that language.
                    object oCountry = DB.ExecuteScalar(String.Format("SELECT country FROM NL_COUNTRY WHERE  fk_language_id = {0} AND country_id = {1}", this.LanguageID, this.CountryCode));
                    // A database NULL is filtered here; a missing row gives no object, makes
                    // ToString throw and ends in the catch below.
                    if(!Convert.IsDBNull(oCountry)) return oCountry.ToString();
                }
                catch { }

                return String.Empty;
            }
        }
        /// <summary>
        /// DE: Liefert die Anrede in der ausgewählten Sprache wieder
        /// </summary>
        public string Salutation
        {
            get
            {
                try
                {
                    // Queried on each read with the current SalutationID and LanguageID. After
                    // Clear both are "0", so the result depends on whether NL_SALUTATION has a row
                    // with id 0 in language 0; a missing row ends in the catch and yields "".
                    mSalutation = DB.ExecuteScalar("SELECT salutation FROM NL_SALUTATION WHERE salutation_id = " + this.SalutationID + " AND fk_language_id = " + this.LanguageID).ToString();
                }
                catch
                {
                    mSalutation = "";
                }
                return mSalutation;
            }
        }
        /// <summary>
        /// DE: Liefert die ausgeschrieben Anrede in der ausgewählten Sprache wieder
        /// </summary>
        public string SalutationLong
        {
            get
            {
                try
                {
                    // Same pattern as Salutation, against NL_SALUTATIONLONG with SalutationLongID;
                    // a missing row or an error yields "".
                    mSalutationLong = DB.ExecuteScalar("SELECT salutationLong FROM NL_SALUTATIONLONG WHERE salutationLong_id = " + this.SalutationLongID + " AND fk_language_id = " + this.LanguageID).ToString();
                }
                catch
                {
                    mSalutationLong = "";
                }
                return mSalutationLong;
            }
        }
        /// <summary>
        /// DE: Liefert den Text für die Anrede in der ausgewählten Sprache wieder
        /// </summary>
        public string SalutationText
        {
            get
            {
                try
                {
                    // Reads the salutation_text column of the same NL_SALUTATION row that
                    // Salutation uses, with the same "" fallback.
                    mSalutationText = DB.ExecuteScalar("SELECT salutation_text FROM NL_SALUTATION WHERE salutation_id = " + this.SalutationID + " AND fk_language_id = " + this.LanguageID).ToString();
                }
                catch
                {
                    mSalutationText = "";
                }
                return mSalutationText;
            }
        }
        /// <summary>
        /// DE: Liefert den Textfür die ausgeschrieben Anrede in der ausgewählten Sprache wieder
        /// </summary>
        public string SalutationLongText
        {
            get
            {
                try
                {
                    // Reads salutationLong_text from the NL_SALUTATIONLONG row that SalutationLong
                    // uses, with the same "" fallback.
                    mSalutationLongText = DB.ExecuteScalar("SELECT salutationLong_text FROM NL_SALUTATIONLONG WHERE salutationLong_id = " + this.SalutationLongID + " AND fk_language_id = " + this.LanguageID).ToString();
                }
                catch
                {
                    mSalutationLongText = "";
                }
                return mSalutationLongText;
            }
        }
        /// <summary>
        /// DE: Liefert ob einer anhängenden Auswahl der SalutationLong Text aufgenommen werden
        /// soll in der ausgewählten Sprache wieder
        /// </summary>
        public bool SalutationLongName
        {
            get
            {
                try
                {
                    // Convert.ToBoolean turns a missing result into false and throws on a database
                    // NULL, which the catch also turns into false. True comes back only when the
                    // row exists and its SalutationLongName column holds true.
                    mSalutationLongName = Convert.ToBoolean(DB.ExecuteScalar("SELECT SalutationLongName FROM NL_SALUTATIONLONG WHERE salutationLong_id = " + this.SalutationLongID + " AND fk_language_id = " + this.LanguageID));
                }
                catch
                {
                    mSalutationLongName = false;
                }
                return mSalutationLongName;
            }
        }

        /// <summary>
        /// Null means "not set". fillParams sends null as false, and fillFields only assigns this
        /// when the loaded row has a FamiliarSalutation column.
        /// </summary>
        public bool? FamiliarSalutation { get; set; }

        /// <summary>
        /// Handled like FamiliarSalutation: sent as false when null, and assigned on load only when
        /// the row has a TrackingConfirmation column.
        /// </summary>
        public bool? TrackingConfirmation { get; set; }

        /// <summary>
        /// DE: Liefert den Text der persönlichen Anrede (Du/Sie) in der ausgewählten Sprache wieder
        /// </summary>
        public string FamiliarSalutationText
        {
            get
            {
                try
                {
                    // Reads FamiliarSalutation_Text from the NL_SALUTATION row selected by
                    // SalutationID and LanguageID, independent of the FamiliarSalutation flag;
                    // errors and missing rows give "".
                    mFamiliarSalutationText = DB.ExecuteScalar("SELECT FamiliarSalutation_Text FROM NL_SALUTATION WHERE salutation_id = " + this.SalutationID + " AND fk_language_id = " + this.LanguageID).ToString();
                }
                catch
                {
                    mFamiliarSalutationText = "";
                }
                return mFamiliarSalutationText;
            }
        }
        private string mFamiliarSalutationText;
        /// <summary>
        /// DE: Liefert den Titel in der ausgewählten Sprache wieder
        /// </summary>
        public string Title
        {
            get
            {
                try
                {
                    // Title lookup in NL_Title by TitleID and LanguageID; the default TitleID "0"
                    // only yields text when such a row exists, otherwise the catch gives "".
                    mTitle = DB.ExecuteScalar("SELECT title FROM NL_Title WHERE title_id = " + this.TitleID + " AND fk_language_id = " + this.LanguageID).ToString();
                }
                catch
                {   
                    mTitle = "";
                }
                return mTitle;
            }
        }
        /// <summary>
        /// DE: Liefert die CompanyID über die Beziehungstabelle
        /// </summary>
        public int CompanyID
        {
            get
            {
                // Takes one parent from NL_RELATION for this contact; with several parents the
                // database decides which one, because there is no ORDER BY. ContactID is
                // concatenated unquoted, so it has to be numeric for the query to run.
                return DBTools.ToInt32(DB.ExecuteScalar("SELECT TOP 1 parent_contact_id FROM  NL_RELATION WHERE child_contact_id = " + this.ContactID));
            }
        }
        /// <summary>
        /// DE: Liefert einen Eintrag der jeweiligen Angestellten dar ("Kontakt ist eine Firma")
        /// </summary>
        public Employees Employees
        {
            get
            {
                // A new Employees object is built on every access; Convert.ToInt32 throws
                // FormatException when ContactID is "" (a contact that is not loaded or saved).
                return new Employees(System.Convert.ToInt32(this.ContactID));
            }
        }
        /// <summary>
        /// DE: Liefert einen Eintrag für den Arbeitnehmer
        /// </summary>
        public Employers Employers
        {
            get
            {
                // Also built anew on each access and has the same numeric ContactID requirement as
                // Employees; SetContactCategories iterates it for types 2 and 4.
                return new Employers(System.Convert.ToInt32(this.ContactID));
            }
        }

        /// <summary>
        /// Joins with one space and trims the ends, so a missing part leaves no stray blank:
        /// FirstName "" and SurName "Smith" give " Smith", trimmed to "Smith".
        /// </summary>
        public string FullName { get { return (this.FirstName + " " + this.SurName).Trim(); } }

        /// <summary>
        /// middlename
        /// </summary>

        public string Middlename { get; set; }
        /// <summary>
        /// job_position
        /// </summary>
        public string JobPosition { get; set; }
        /// <summary>
        /// job
        /// </summary>
        public string Job { get; set; }
        /// <summary>
        /// branch
        /// </summary>
        public string Branch { get; set; }
        /// <summary>
        /// departement
        /// </summary>
        public string Departement { get; set; }
        /// <summary>
        /// employee
        /// </summary>
        public string Employee { get; set; }
        /// <summary>
        /// phone3
        /// </summary>
        public string Phone3 { get; set; }
        /// <summary>
        /// phone4
        /// </summary>
        public string Phone4 { get; set; }
        /// <summary>
        /// phone5
        /// </summary>
        public string Phone5 { get; set; }
        /// <summary>
        /// email2
        /// </summary>
        public string Email2 { get; set; }
        /// <summary>
        /// web2
        /// </summary>
        public string Web2 { get; set; }
        /// <summary>
        /// supplement1
        /// </summary>
        public string Supplement1 { get; set; }
        /// <summary>
        /// supplement2
        /// </summary>
        public string Supplement2 { get; set; }
        /// <summary>
        /// supplement3
        /// </summary>
        public string Supplement3 { get; set; }
        /// <summary>
        /// supplement4
        /// </summary>
        public string Supplement4 { get; set; }
        /// <summary>
        /// supplement5
        /// </summary>
        public string Supplement5 { get; set; }
        /// <summary>
        /// supplement1
        /// </summary>
        public string Supplement1ID { get; set; }
        /// <summary>
        /// supplement2
        /// </summary>
        public string Supplement2ID { get; set; }
        /// <summary>
        /// supplement3
        /// </summary>
        public string Supplement3ID { get; set; }
        /// <summary>
        /// supplement4
        /// </summary>
        public string Supplement4ID { get; set; }
        /// <summary>
        /// regions-Title
        /// </summary>
        public string RegionID { get; set; }
        /// <summary>
        /// region-description
        /// </summary>
        public string District { get; set; }
        /// <summary>
        /// fk_districtid
        /// </summary>
        public string DistrictID { get; set; }
        /// <summary>
        /// username
        /// </summary>
        public string Username { get; set; }
        /// <summary>
        /// IP
        /// </summary>
        public string IP { get; set; }

        #region "Investor Type"
        
        public string InvestorTypeID { get; set; }        
        public string InvestorType { get; set; }
        
        #endregion

        #region Topics

        public Topics Topics
        {
            set { mTopics = value; }
            get
            {
                if (mTopics == null)
                {
                    // Loaded on first access for the current ContactID and kept afterwards;
                    // int.Parse throws when ContactID is "" or not numeric. Loading another
                    // contact into the same object does not reset this field, so it keeps the
                    // first topics until the setter replaces them.
                    mTopics = new Topics(int.Parse(this.ContactID));
                }
                return mTopics;
            }

        }

        #endregion


        /// <summary>
        /// Returns the highest history id among this contact's category change requests
        /// (IsChangeRequest = 1 and modification_type 'Category'). The literal matches
        /// ModificationType.Category.ToString(), so renaming that enum member would stop this query
        /// from finding anything.
        /// </summary>
        public static Nullable<int> GetLatestCategoryHistoryID(int contactId)
        {
            string latestHistoryId = DB.ExecuteScalar(
                                                    "Select MAX ([_CUB_log_NL_CONTACT_id]) From _CUB_log_NL_CONTACT " +
                                                    "Where fk_contact_id = @ContactId " +
                                                    "AND IsChangeRequest = 1 " +
                                                    "AND modification_type = 'Category'",
                                                    new SqlParameter("@ContactId", contactId)
                                                   );

            // MAX over no rows gives NULL, which Utility.ParseNullableInt turns into a null
            // result, meaning the contact has no pending category request.
            return Utility.ParseNullableInt(latestHistoryId);
        }
        #endregion

        /// <summary>
        /// DE: Fehlermeldung auslesen und setzen
        /// </summary>
        public string ErrorMeassage
        {
            get { return gsErrorMeassage; }
            set { gsErrorMeassage = value; }
        }

        /// <summary>
        /// Starts from the defaults in Clear and the shared connection string from DB;
        /// Status_Change_Date is stamped with the current time because Clear writes the status
        /// field directly and so never stamps it.
        /// </summary>
        public Contact()
        {
            this.Status_Change_Date = System.DateTime.Now;
            this.Clear();
            this.Connection = DB.Connection;
        }

        /// <summary>
        /// Runs the same defaults and then Load(ID), which searches by id. After construction,
        /// ContactID is the loaded id, "" when no row matched, or "0" when several did, so callers
        /// can test it to see whether the load worked.
        /// </summary>
        public Contact(String ID)
        {
            this.Status_Change_Date = System.DateTime.Now;
            Clear();
            this.Connection = DB.Connection;
            this.Load(ID);
        }

        /// <summary>
        /// Resets the row fields to the defaults the insert expects: ids "0", ContactTypeID "1",
        /// status "2", MailFormatID "1", text "". These match the fallbacks fillParams uses for
        /// unparsable ids. FamiliarSalutation, TrackingConfirmation, Version, Status_Change_Date,
        /// Connection, the flags and the cached mTopics and oldContactCopy are left as they were.
        /// </summary>
        public void Clear()
        {
            // An empty ContactID is what makes Save choose AddNew, and what makes Search run a
            // filtered search instead of an id lookup.
            this.ContactID = "";
            this.ContactTypeID = "1";
            this.TitleID = "0";
            this.FirstName = "";
            this.SurName = "";
            this.SalutationID = "0";
            this.SalutationLongID = "0";
            this.Address1 = "";
            this.Address2 = "";
            this.PostBox = "";
            this.PostalCode = "";
            this.City = "";
            this.Region = "";
            this.CountryCode = "0";
            // Written to the field directly, which skips the trim in the Email setter; "" is
            // already trimmed.
            this.mEmail = "";
            this.DateOfBirth = "";
            this.SexID = "0";
            this.MaritalStatusID = "0";
            this.LanguageID = "0";
            this.Password = "";
            this.Phone = "";
            this.PhoneCompany = "";
            this.Fax = "";
            this.Mobile = "";
            this.Web = "";
            this.Company = "";
            this.CompanyFormation = "";
            this.PositionID = "0";
            this.JobID = "0";
            this.BranchID = "0";
            this.DepartementID = "0";
            this.EmployeeID = "0";
            // Written to the field, not through ContactStatus, so clearing does not move
            // Status_Change_Date.
            this.mContactStatus = "2";
            this.MailFormatID = "1";
            this.LastUserID = "0";
            this.LastUserDate = "";
            this.BounceCounter = "";
            this.Comment = "";
            this.Source = "";
            this.SubscriberDate = "";
            this.mCode = "";
            this.mSalutation = "";
            this.mSalutationLong = "";
            this.TestRecipient = false;
            this.mSalutationText = "";
            this.mSalutationLongText = "";
            this.mTitle = "";
            this.Middlename = "";
            this.JobPosition = "";
            this.Job = "";
            this.Branch = "";
            this.Departement = "";
            this.Employee = "";
            this.Phone3 = "";
            this.Phone4 = "";
            this.Phone5 = "";
            this.Email2 = "";
            this.Web2 = "";
            this.Supplement1 = "";
            this.Supplement2 = "";
            this.Supplement3 = "";
            this.Supplement4 = "";
            this.Supplement5 = "";
            this.Supplement1ID = "0";
            this.Supplement2ID = "0";
            this.Supplement3ID = "0";
            this.Supplement4ID = "0";
            this.RegionID = "0";
            this.District = "";
            this.DistrictID = "0";
            this.Username = "";
            this.IP = "";
            this.Partner = false;
            this.InvestorTypeID = "0";
            this.InvestorType = "";
        }



        #region Bool-Methods

        /// <summary>
        /// If email already exists?
        /// </summary>
        /// <param name="email">E-Mail</param>
        /// <returns>already exists? true : no? false</returns>
        public static bool CheckLoginEMail(string email, string password)
        {
            // Returns true when at least one contact with the given email and password has a
            // status below 11. Both values travel as parameters and are compared by the database's
            // collation; nothing is hashed here, so the password column is compared with the value
            // passed in.
            SqlDataReader sqldr;
            bool checkResult = false;

            SqlParameter[] sqlparamChk = new SqlParameter[2];

            sqlparamChk[0] = new SqlParameter("@Email", email);
            sqlparamChk[1] = new SqlParameter("@Password", password);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (email = @Email AND password = @Password AND fk_contactstatus_id<11)";
            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            // Read returns true on the first matching row; TOP 1 limits the result to one row, so
            // the loop-free check is enough.
            if (sqldr.Read())
            {
                checkResult = true;
            }
            sqldr.Close();
            return checkResult;
        }

        /// <summary>
        /// If ID already exists?
        /// </summary>
        /// <param name="contactID">contact id</param>
        /// <param name="password">password</param>
        /// <returns>already exists? true : no? false</returns>
        public static bool CheckLoginID(string contactID, string password)
        {
            // Same check as CheckLoginEMail but keyed on contact_id; the id is passed as a string
            // parameter and converted by the server.
            SqlDataReader sqldr;
            bool checkResult = false;

            SqlParameter[] sqlparamChk = new SqlParameter[2];

            sqlparamChk[0] = new SqlParameter("@ContactID", contactID);
            sqlparamChk[1] = new SqlParameter("@Password", password);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (contact_id = @ContactID AND password = @Password AND fk_contactstatus_id < 11)";
            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            if (sqldr.Read())
            {
                checkResult = true;
            }
            sqldr.Close();
            return checkResult;
        }

        /// <summary>
        /// If username already exists?
        /// </summary>
        /// <param name="username">username</param>
        /// <param name="password">password</param>
        /// <returns>already exists? true : no? false</returns>
        public static bool CheckLoginUserName(string username, string password)
        {
            // Same check keyed on username and password, also restricted to statuses below 11.
            SqlDataReader sqldr;
            bool checkResult = false;

            SqlParameter[] sqlparamChk = new SqlParameter[2];

            sqlparamChk[0] = new SqlParameter("@UserName", username);
            sqlparamChk[1] = new SqlParameter("@Password", password);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (username = @UserName AND password = @Password AND fk_contactstatus_id<11)";
            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            if (sqldr.Read())
            {
                checkResult = true;
            }
            sqldr.Close();
            return checkResult;
        }

        public int getContactIDUsername(string UserName)
        {
            // Returns the id of one contact with this username and status below 11, or 0 when none
            // exists; with several matches TOP 1 without ORDER BY leaves the choice to the
            // database.
            SqlDataReader sqldr;
            int ContactIDInt = 0;

            SqlParameter[] sqlparamChk = new SqlParameter[1];
            sqlparamChk[0] = new SqlParameter("@username", UserName);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (username = @username and fk_contactstatus_id < 11)";
            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            if (sqldr.Read())
            {
                ContactIDInt = Convert.ToInt32(sqldr["contact_id"]);
            }

            sqldr.Close();
            return ContactIDInt;
        }

        /// <summary>
        /// check if user name exists....and another contactid
        /// </summary>
        /// <param name="username">username</param>
        /// <param name="contactID">contactID</param>
        /// <returns>true: user name not found or reuses own user name : false: username already exists</returns>
        public static bool CheckUserName(string username, string contactID)
        {
            // Starts from true, meaning "username is free": only another contact (any contact_id
            // except the one given) with status below 11 and the same username turns it false.
            // Example: contact 42 keeping its own username returns true; contact 43 trying to take
            // it returns false.
            SqlDataReader sqldr;
            bool checkResult = true;

            SqlParameter[] sqlparamChk = new SqlParameter[2];

            sqlparamChk[0] = new SqlParameter("@UserName", username);
            sqlparamChk[1] = new SqlParameter("@ContactID", contactID);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (username = @UserName AND NOT contact_id = @ContactID AND fk_contactstatus_id<11)";
            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            if (sqldr.Read())
            {
                checkResult = false;
            }
            sqldr.Close();
            return checkResult;
        }

        /// <summary>
        /// Is email new?
        /// </summary>
        /// <param name="email">Bla</param>
        /// <returns>new? True : NO? fals</returns>
        public static bool CheckEmail(string email)
        {
            // Returns true when no contact below status 11 uses the address yet, so the address is
            // free for a new contact; it tests HasRows and never reads a row.
            SqlParameter[] sqlparamChk = new SqlParameter[1];
            sqlparamChk[0] = new SqlParameter("@email", email);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (email = @email and fk_contactstatus_id < 11)";
            SqlDataReader sqldr = DB.ExecuteReader(sc, sqlparamChk);
            bool EmailValid;

            if (sqldr.HasRows)
            {
                EmailValid = false;
            }
            else
            {
                EmailValid = true;
            }

            sqldr.Close();
            return EmailValid;
        }

        /// <summary>
        /// Like CheckEmail but ignores the contact with contactId, so a contact can keep its own
        /// address: true means no other active contact has this email.
        /// </summary>
        public static bool CheckEmailExceptForContact(string email, int contactId)
        {
            SqlDataReader sqldr = DB.ExecuteReader("SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (email = @email and fk_contactstatus_id < 11 and contact_id <> @contactId )",
                                        new List<SqlParameter> {new SqlParameter("@email", email),new SqlParameter("@contactId",contactId)}.ToArray());

            bool EmailValid = !sqldr.HasRows;

            sqldr.Close();
            return EmailValid;
        }
        public static Int32 GetContactIDEmail(string email)
        {
            // Returns the id of one contact with this email and status below 11, or 0 when none
            // exists; with duplicates TOP 1 without ORDER BY returns an arbitrary one.
            Int32 ContactIDInt = 0;

            SqlParameter[] sqlparamChk = new SqlParameter[1];
            sqlparamChk[0] = new SqlParameter("@email", email);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (email = @email and fk_contactstatus_id < 11)";
            SqlDataReader sqldr = DB.ExecuteReader(sc, sqlparamChk);

            if (sqldr.Read())
            {
                ContactIDInt = Convert.ToInt32(sqldr["contact_id"]);
            }

            sqldr.Close();
            return ContactIDInt;
        }

        /// <summary>
        /// Returns the ID of the active contact with the given e-mail address
        /// </summary>
        /// <param name="email">E-Mail</param>
        /// <returns>contact id or 0</returns>
        public static int GetContactID(string email)
        {
            // Same query and result as GetContactIDEmail: a contact id or 0 when no contact below
            // status 11 has the email.
            SqlDataReader sqldr;
            int contactIDInt = 0;

            SqlParameter[] sqlparamChk = new SqlParameter[1];
            sqlparamChk[0] = new SqlParameter("@email", email);
            string sc = "SELECT TOP 1 contact_id FROM NL_CONTACT WHERE (email = @email and fk_contactstatus_id < 11)";
            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            if (sqldr.Read())
            {
                contactIDInt = Convert.ToInt32(sqldr["contact_id"]);
            }

            sqldr.Close();
            return contactIDInt;
        }
        /// <summary>
        /// DE: Prüft, ob die E-Mail Adresse bereits in der Datenbank vorhanden ist.
        /// </summary>
        /// <param name="Email">Zu prüfende E-Mail</param>
        /// <returns>Ergebnis - true für nicht vorhanden, false für existiert schon</returns>
        public static bool CheckContactEmail(string ContactID, string Email)
        {
            // Returns true when no contact other than ContactID has this email with a status below
            // 11; the id goes in as a string parameter, and without TOP 1 the reader only checks
            // HasRows.
            SqlParameter[] sqlparamChk = new SqlParameter[2];

            sqlparamChk[0] = new SqlParameter("@ContactID", ContactID);
            sqlparamChk[1] = new SqlParameter("@Email", Email);

            string sc = "SELECT contact_id FROM NL_CONTACT WHERE (fk_contactstatus_id < 11) AND (email = @Email) AND (NOT (contact_id = @ContactID))";
            SqlDataReader sqldr = DB.ExecuteReader(sc, sqlparamChk);

            bool result = !sqldr.HasRows;
            sqldr.Close();
            return result;
        }
        /// <summary>
        /// Generates a PW
        /// </summary>
        public void generateCode()
        {
            // Writes mCode directly, which skips the database check in the Code setter. AddNew
            // calls this before the insert so the new row gets a fresh code, and GetContactHash
            // uses that code straight away.
            mCode = this.getCode();
        }
        /// <summary>
        /// Checks if the Code to the ContactID is Correct.
        /// </summary>
        /// <param name="aContactHash">aContactID</param>
        /// <returns>Correct? true : no?false</returns>
        public bool CheckContactHash(string aContactHash)
        {
            // Compares with the MD5 built from ContactID and the current mCode; the comparison is
            // ordinal and case-sensitive, and GetContactHash yields lowercase hex, so an uppercase
            // copy of a valid hash fails. A null argument throws NullReferenceException.
            if (aContactHash.Equals(this.GetContactHash()))
                return true;
            else
                return false;
        }

        /// <summary>
        /// Checks if the Hash to the ContactID is Correct.
        /// </summary>
        /// <param name="aContactCode">aContactID</param>
        /// <returns>Correct? true : no?false</returns>
        public bool CheckContactHashDate(string aContactHashDate)
        {
            // Valid only on the local calendar day the hash was built: GetContactHashDate appends
            // today's date, so a link built at 23:59 fails a minute later.
            if (aContactHashDate.Equals(this.GetContactHashDate()))
                return true;
            else
                return false;
        }

        /// <summary>
        /// Checks if the Hash to the ContactID is Correct.
        /// </summary>
        /// <param name="aContactCode">aContactID</param>
        /// <returns>Correct? true : no?false</returns>
        public bool CheckContactHashDate(string aContactHashDate, int aDays)
        {
            // Compares with today's date hash in the same way as the one-argument overload.
            if (aContactHashDate.Equals(this.GetContactHashDate()))
                return true;
            else
                return false;
        }

        #endregion

        #region Get methods
        /// <summary>
        /// Generates an MD5 Hash from the Contact ID and the Code
        /// </summary>
        /// <returns>Correct? true : no?false</returns>
        public string GetContactHash()
        {
            // Builds the key "CI" + ContactID + "CO" + mCode, for example ContactID "42" and mCode
            // "k3x9ab" give "CI42COk3x9ab", encodes it with the system's default code page and
            // hashes it with MD5. mCode is read directly, so the result depends on whichever code
            // the object holds at that moment.
            System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create();
            string key = "CI" + this.ContactID + "CO" + this.mCode;
            byte[] hash = md5.ComputeHash(System.Text.Encoding.Default.GetBytes(key));
            StringBuilder sOutput = new StringBuilder();
            // Each of the 16 hash bytes becomes two lowercase hex digits, so the result is always
            // 32 characters long.
            for (int i = 0; i < hash.Length; i++)
            {
                sOutput.Append(hash[i].ToString("x2"));
            }
            return sOutput.ToString();
        }

        /// <summary>
        /// Generates an MD5 Hash from the Contact ID and the Code
        /// valid also over the day
        /// </summary>
        /// <returns>Correct? true : no?false</returns>
        public string GetContactHashDate()
        {
            System.Security.Cryptography.MD5 md5 = System.Security.Cryptography.MD5.Create();
            // Same key as GetContactHash plus "DA" and the local date, for example
            // "CI42COk3x9abDA20240115" on that day; the hash therefore changes at local midnight.
            string key = "CI" + this.ContactID + "CO" + this.mCode + "DA" + System.DateTime.Now.ToString("yyyyMMdd");
            byte[] hash = md5.ComputeHash(System.Text.Encoding.Default.GetBytes(key));
            StringBuilder sOutput = new StringBuilder();
            for (int i = 0; i < hash.Length; i++)
            {
                sOutput.Append(hash[i].ToString("x2"));
            }
            return sOutput.ToString();
        }

        /// <summary>
        /// Generates String xyz zyxyz einer Länge von 10 (Method)
        /// </summary>
        internal string getCode()
        {
            // Produces a code of 10 to 13 characters, because 10 plus a random 0–3 sets the
            // length; each character is drawn from the 36 lowercase letters and digits of the key
            // below.
            int I;
            string Result = "";
            string key = "abcdefghijklnmopqrstuvwxyz0123456789";
            int keyLength = 10 + GetSecureRandom(4);
            for (I = 0; I < keyLength; I++)
            {
                // Picks one character at a random index 0–35; for example, an index of 28 selects
                // '2', because indices 0–25 are the letters and 26–35 the digits in key order.
                Result = Result + key.Substring(GetSecureRandom(key.Length), 1);
            }
            return Result;
        }

        /// <summary>
        /// Returns a cryptographically strong random number between 0 and maxValue - 1
        /// </summary>
        private static int GetSecureRandom(int maxValue)
        {
            // Four random bytes become an unsigned 32-bit number, and the remainder of dividing it
            // by maxValue gives 0 to maxValue − 1; for example 1000 % 36 = 28. A maxValue of 0
            // throws DivideByZeroException. A new generator is created and disposed on each call.
            byte[] buffer = new byte[4];
            using (System.Security.Cryptography.RNGCryptoServiceProvider rng = new System.Security.Cryptography.RNGCryptoServiceProvider())
            {
                rng.GetBytes(buffer);
            }
            return (int)(BitConverter.ToUInt32(buffer, 0) % (uint)maxValue);
        }

        #endregion

        /// <summary>
        /// Checks if E-Mail address already used
        /// </summary>
        /// <param name="Email">Chek-Email</param>
        /// <returns>Retrieved password</returns>
        public string checkSetCode(string Email)
        {
            // Returns the stored code only when exactly one contact below status 11 has this
            // email; no match or several matches both give "", so a caller cannot tell those cases
            // apart. An empty email returns "" without querying.
            int i = 0;
            String strPasswort = "";
            if (Email != "")
            {
                SqlParameter[] sqlparamChk = new SqlParameter[1];
                sqlparamChk[0] = new SqlParameter("@Email", Email);
                string sc = "SELECT code FROM NL_CONTACT WHERE (email = @Email AND fk_contactstatus_id < 11)";
                SqlDataReader sqldr = DB.ExecuteReader(sc, sqlparamChk);
                while (sqldr.Read())
                {
                    i = i + 1;
                    strPasswort = sqldr["code"].ToString();
                }
                // The loop counts every matching row and keeps the last code read, and this check
                // throws that code away unless the count is exactly 1.
                if (i != 1)
                {
                    strPasswort = "";
                }
                sqldr.Close();
            }
            return strPasswort;
        }

        /// <summary>
        /// Generates a PW with 7-9 characters (ONLY Klein, Gross und Zahlen)
        /// </summary>
        public void generatePassword()
        {
            // Fills Password with 7 to 9 random characters (7 plus 0–2) drawn from upper- and
            // lowercase letters without o/O and digits 1–9. Only the field changes; the new
            // password reaches the database with the next Save.
            int i;
            String key = "abcdefghijklnmpqrstuvwxyzABCDEFGHIJKLNMPQRSTUVWXYZ123456789";
            string Result = "";
            int keyLength = 7 + GetSecureRandom(3);
            for (i = 0; i < keyLength; i++)
            {
                Result = Result + key.Substring(GetSecureRandom(key.Length), 1);
            }
            this.Password = Result;
        }

        #region Load, Search
        /// <summary>
        /// Loads the Contact with the given ID
        /// </summary>
        /// <param name="Id">Id of the Contact</param>
        /// <returns></returns>
        public void Load(int id, bool loadFromHistory)
        {
            // With loadFromHistory the fields come from the newest history version of this id
            // instead of NL_Contact. When the history has no entry, GetLatestHistoryByContactID
            // sets ContactID to "" and the normal load from NL_Contact runs instead.
            if (loadFromHistory)
            {
                // The id and status are set first so the object is consistent even if the history
                // lookup finds nothing; a found row overwrites both through fillFields.
                ContactID = id.ToString();
                this.mContactStatus = "3";

                GetLatestHistoryByContactID(id);

                if (this.ContactID == "")
                {
                    Load(id.ToString());
                }
            }
            else
            {
                Load(id.ToString());
            }
        }

        /// <summary>
        /// Loads the Contact with the given ID
        /// </summary>
        /// <param name="ID">ID of the Contact</param>
        public void Load(string Id)
        {
            // Status "3" together with a non-empty id makes Search take its id branch, which
            // filters only on contact_id; the loaded row then replaces the status with its own
            // value.
            this.ContactID = Id;
            this.mContactStatus = "3";
            this.Search();
        }
        /// <summary>
        /// Loads the Contact with the given ID & Status-TableID
        /// </summary>
        /// <param name="Id">Id of the Contact</param>
        /// <param name="StatusId">Status-ID</param>
        public void Load(String Id, String statusId)
        {
            // With statusId "100", Search ignores the id and runs a filtered search, using mCode
            // as the status filter; any other status gives the same id lookup as Load(string).
            this.ContactID = Id;
            this.mContactStatus = statusId;
            this.Search();
        }
        /// <summary>
        /// Generates an SQL Parameter list from all the fields
        /// </summary>
        /// <returns>SQL Parameter list for the class</returns>
        private List<SqlParameter> fillParams()
        {
            // Normal saves use this overload, so the force flag that lets some fields override the
            // stored copy stays off.
            return fillParams(false);
        }
        /// <summary>
        /// Generates an SQL Parameter list from all the fields
        /// </summary>
        /// <returns>SQL Parameter list for the class</returns>
        private List<SqlParameter> fillParams(bool isForceOverWrite)
        {
            // Builds the parameter list of udsp_NL_InsertContact and udsp_NL_UpdateContact from
            // the fields. Ids that do not parse as integers fall back to 0 (status 2, mail format
            // and contact type 1), and null text becomes "". With NotOverwriteExistValue and a
            // snapshot, stored values win: ids keep a stored non-zero value, and text keeps any
            // stored non-empty value. Example: stored City "Bern", new City "Zurich" sends "Bern";
            // stored "" sends "Zurich".
            List<SqlParameter> sqlparams = new List<SqlParameter>(70);
            int outInt = 0;

            // @fk_title_id
            SqlParameter sqlparam = new SqlParameter("@fk_title_id", SqlDbType.Int);
            sqlparam.Value = ((object)TitleID != null && int.TryParse(TitleID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(TitleID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            // For title, first name, surname and salutation, isForceOverWrite lets the new value
            // through even when a stored one exists. Most other fields ignore that flag. The
            // stored value is passed as its raw string, such as "5", and the provider converts it
            // to the Int type.
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.TitleID) || oldContactCopy.TitleID == "0" || isForceOverWrite) ? sqlparam.Value : oldContactCopy.TitleID);
            sqlparams.Add(sqlparam);

            // @firstname
            sqlparam = new SqlParameter("@firstname", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(FirstName ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.FirstName) || isForceOverWrite) ? sqlparam.Value : oldContactCopy.FirstName);
            sqlparams.Add(sqlparam);

            // @surname
            sqlparam = new SqlParameter("@surname", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(SurName ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.SurName) || isForceOverWrite) ? sqlparam.Value : oldContactCopy.SurName);
            sqlparams.Add(sqlparam);

            // @fk_salutation_id
            sqlparam = new SqlParameter("@fk_salutation_id", SqlDbType.Int);
            sqlparam.Value = ((object)SalutationID != null && int.TryParse(SalutationID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(SalutationID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.SalutationID) || oldContactCopy.SalutationID == "0" || isForceOverWrite) ? sqlparam.Value : oldContactCopy.SalutationID);
            sqlparams.Add(sqlparam);

            // @address_1
            sqlparam = new SqlParameter("@address_1", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Address1 ?? string.Empty);
            // Address and most other text fields use the reverse test: a non-empty stored value
            // always wins, with no force option, so this mode cannot clear or replace such a
            // field.
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Address1)) ? oldContactCopy.Address1 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @address_2
            sqlparam = new SqlParameter("@address_2", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Address2 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Address2)) ? oldContactCopy.Address2 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @postbox
            sqlparam = new SqlParameter("@postbox", SqlDbType.NVarChar, 20);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(PostBox ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.PostBox)) ? oldContactCopy.PostBox : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @postalcode
            sqlparam = new SqlParameter("@postalcode", SqlDbType.NVarChar, 20);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(PostalCode ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.PostalCode)) ? oldContactCopy.PostalCode : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @city
            sqlparam = new SqlParameter("@city", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(City ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.City)) ? oldContactCopy.City : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @region
            sqlparam = new SqlParameter("@region", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Region ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy!=null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Region)) ? oldContactCopy.Region : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @countrycode
            sqlparam = new SqlParameter("@countrycode", SqlDbType.Int);
            sqlparam.Value = ((object)CountryCode != null && int.TryParse(CountryCode, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(CountryCode)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            // Country code keeps a stored non-zero code; unlike title and salutation,
            // isForceOverWrite does not apply here.
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.CountryCode) || oldContactCopy.CountryCode == "0") ? sqlparam.Value : oldContactCopy.CountryCode);
            sqlparams.Add(sqlparam);

            // @email
            sqlparam = new SqlParameter("@email", SqlDbType.NVarChar, 128);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(mEmail ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.mEmail)) ? oldContactCopy.mEmail : sqlparam.Value);
            // Forcing replaces the email with mEmail in every case, after the keep-stored rule and
            // even when NotOverwriteExistValue is off, and sends it without __EncodeValue.
            if (isForceOverWrite)
                sqlparam.Value = mEmail;
                
            sqlparams.Add(sqlparam);

            // @date_of_birth
            sqlparam = new SqlParameter("@date_of_birth", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(DateOfBirth ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.DateOfBirth)) ? oldContactCopy.DateOfBirth : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @fk_sex_id
            sqlparam = new SqlParameter("@fk_sex_id", SqlDbType.Int);
            sqlparam.Value = ((object)SexID != null && int.TryParse(SexID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(SexID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.SexID) || oldContactCopy.SexID == "0") ? sqlparam.Value : oldContactCopy.SexID);
            sqlparams.Add(sqlparam);

            // @fk_maritalstatus_id
            sqlparam = new SqlParameter("@fk_maritalstatus_id", SqlDbType.Int);
            sqlparam.Value = ((object)MaritalStatusID != null && int.TryParse(MaritalStatusID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(MaritalStatusID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.MaritalStatusID) || oldContactCopy.MaritalStatusID == "0") ? sqlparam.Value : oldContactCopy.MaritalStatusID);
            sqlparams.Add(sqlparam);

            // @fk_language_id
            sqlparam = new SqlParameter("@fk_language_id", SqlDbType.Int);
            sqlparam.Value = ((object)LanguageID != null && int.TryParse(LanguageID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(LanguageID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            // Language keeps any non-empty stored value, so a stored "0" also wins over a new
            // language, unlike the other ids, which treat "0" as empty.
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.LanguageID)) ? oldContactCopy.LanguageID : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @password
            sqlparam = new SqlParameter("@password", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Password ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Password)) ? oldContactCopy.Password : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @phone
            sqlparam = new SqlParameter("@phone", SqlDbType.NVarChar, 25);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Phone ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Phone)) ? oldContactCopy.Phone : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @phone_company
            sqlparam = new SqlParameter("@phone_company", SqlDbType.NVarChar, 25);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(PhoneCompany ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.PhoneCompany)) ? oldContactCopy.PhoneCompany : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @fax
            sqlparam = new SqlParameter("@fax", SqlDbType.NVarChar, 25);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Fax ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Fax)) ? oldContactCopy.Fax : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @mobile
            sqlparam = new SqlParameter("@mobile", SqlDbType.NVarChar, 25);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Mobile ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Mobile)) ? oldContactCopy.Mobile : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @web
            sqlparam = new SqlParameter("@web", SqlDbType.NVarChar, 100);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Web ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Web)) ? oldContactCopy.Web : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @company
            sqlparam = new SqlParameter("@company", SqlDbType.NVarChar, 50);
            // Company is the one text value in this list passed without CUDBUtility.__EncodeValue;
            // it still keeps a non-empty stored value when the keep-stored rule is active.
            sqlparam.Value = (Company ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null)
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Company)) ? oldContactCopy.Company : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @company_formation
            sqlparam = new SqlParameter("@company_formation", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(CompanyFormation ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.CompanyFormation)) ? oldContactCopy.CompanyFormation : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @fk_position_id
            sqlparam = new SqlParameter("@fk_position_id", SqlDbType.Int);
            // Position id goes in as a plain int or 0, without __EncodeValue, and follows the same
            // keep-stored rule as the other ids.
            sqlparam.Value = ((object)PositionID != null && int.TryParse(PositionID, out outInt)) ? Convert.ToInt32(PositionID) : 0;
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.PositionID) || oldContactCopy.PositionID == "0") ? sqlparam.Value : oldContactCopy.PositionID);
            sqlparams.Add(sqlparam);

            // @fk_job_id
            sqlparam = new SqlParameter("@fk_job_id", SqlDbType.Int);
            sqlparam.Value = ((object)JobID != null && int.TryParse(JobID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(JobID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.JobID) || oldContactCopy.JobID == "0") ? sqlparam.Value : oldContactCopy.JobID);
            sqlparams.Add(sqlparam);

            // @fk_branch_id
            sqlparam = new SqlParameter("@fk_branch_id", SqlDbType.Int);
            sqlparam.Value = ((object)BranchID != null && int.TryParse(BranchID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(BranchID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.BranchID) || oldContactCopy.BranchID == "0") ? sqlparam.Value : oldContactCopy.BranchID);
            sqlparams.Add(sqlparam);

            // @fk_departement_id
            sqlparam = new SqlParameter("@fk_departement_id", SqlDbType.Int);
            sqlparam.Value = ((object)DepartementID != null && int.TryParse(DepartementID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(DepartementID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.DepartementID) || oldContactCopy.DepartementID == "0") ? sqlparam.Value : oldContactCopy.DepartementID);
            sqlparams.Add(sqlparam);

            // @fk_employee_id
            sqlparam = new SqlParameter("@fk_employee_id", SqlDbType.Int);
            sqlparam.Value = ((object)EmployeeID != null && int.TryParse(EmployeeID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(EmployeeID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                 sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.EmployeeID) || oldContactCopy.EmployeeID == "0") ? sqlparam.Value : oldContactCopy.EmployeeID);
            sqlparams.Add(sqlparam);

            // @fk_contactstatus_id
            sqlparam = new SqlParameter("@fk_contactstatus_id", SqlDbType.Int);
            // Status falls back to 2, the default from Clear, when the text does not parse; a
            // stored non-zero status wins when the keep-stored rule is active, so in that mode a
            // status change made on this object is not saved.
            sqlparam.Value = ((object)mContactStatus != null && int.TryParse(mContactStatus, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(mContactStatus)) : Renmenex.Utility.CUDBUtility.__EncodeValue(2);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.mContactStatus) || oldContactCopy.mContactStatus == "0") ? sqlparam.Value : oldContactCopy.mContactStatus);
            sqlparams.Add(sqlparam);

            // @fk_mailformat_id
            sqlparam = new SqlParameter("@fk_mailformat_id", SqlDbType.Int);
            sqlparam.Value = ((object)MailFormatID != null && int.TryParse(MailFormatID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(MailFormatID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(1);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.MailFormatID) || oldContactCopy.MailFormatID == "0") ? sqlparam.Value : oldContactCopy.MailFormatID);
            sqlparams.Add(sqlparam);

            // @fk_last_user_id
            sqlparam = new SqlParameter("@fk_last_user_id", SqlDbType.Int);
            sqlparam.Value = ((object)LastUserID != null && int.TryParse(LastUserID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(LastUserID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            // Last user id keeps any non-empty stored value, including "0", like language.
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.LastUserID)) ? oldContactCopy.LastUserID : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @bounce_counter
            sqlparam = new SqlParameter("@bounce_counter", SqlDbType.Int);
            // The bounce counter is always sent as 0, whatever BounceCounter holds and whether or
            // not the keep-stored rule is active.
            sqlparam.Value = 0;
            sqlparams.Add(sqlparam);
     
            // @comment
            sqlparam = new SqlParameter("@comment", SqlDbType.NVarChar, 1500);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Comment ?? string.Empty);
            if(NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Comment)) ? oldContactCopy.Comment : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @source
            sqlparam = new SqlParameter("@source", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Source ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Source)) ? oldContactCopy.Source : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @fk_contacttype_id
            sqlparam = new SqlParameter("@fk_contacttype_id", SqlDbType.Int);
            sqlparam.Value = ((object)ContactTypeID != null && int.TryParse(ContactTypeID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(ContactTypeID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(1);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.ContactTypeID) || oldContactCopy.ContactTypeID == "0") ? sqlparam.Value : oldContactCopy.ContactTypeID);
            sqlparams.Add(sqlparam);

            // @test_recipient
            sqlparam = new SqlParameter("@test_recipient", SqlDbType.Bit);
            // Test recipient, partner, status date, code and the two nullable flags are always
            // sent from this object, without comparing them to the stored copy.
            sqlparam.Value = TestRecipient;
            sqlparams.Add(sqlparam);

            // @code
            sqlparam = new SqlParameter("@code", SqlDbType.NVarChar, 50);
            // The code comes from mCode: the loaded code, a code from generateCode or one accepted
            // by the Code setter. The Code getter is not used here, so no extra query runs.
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(mCode ?? string.Empty);
            sqlparams.Add(sqlparam);

            // @middlename
            sqlparam = new SqlParameter("@middlename", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Middlename ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Middlename)) ? oldContactCopy.Middlename : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @job_position
            sqlparam = new SqlParameter("@job_position", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(JobPosition ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.JobPosition)) ? oldContactCopy.JobPosition : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @job
            sqlparam = new SqlParameter("@job", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Job ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Job)) ? oldContactCopy.Job : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @branch
            sqlparam = new SqlParameter("@branch", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Branch ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Branch)) ? oldContactCopy.Branch : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @departement
            sqlparam = new SqlParameter("@departement", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Departement ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Departement)) ? oldContactCopy.Departement : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @employee
            sqlparam = new SqlParameter("@employee", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Employee ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Employee)) ? oldContactCopy.Employee : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @phone3
            sqlparam = new SqlParameter("@phone3", SqlDbType.NVarChar, 25);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Phone3 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Phone3)) ? oldContactCopy.Phone3 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @phone4
            sqlparam = new SqlParameter("@phone4", SqlDbType.NVarChar, 25);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Phone4 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Phone4)) ? oldContactCopy.Phone4 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @phone5
            sqlparam = new SqlParameter("@phone5", SqlDbType.NVarChar, 25);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Phone5 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Phone5)) ? oldContactCopy.Phone5 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @email2
            sqlparam = new SqlParameter("@email2", SqlDbType.NVarChar, 128);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Email2 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Email2)) ? oldContactCopy.Email2 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @web2
            sqlparam = new SqlParameter("@web2", SqlDbType.NVarChar, 100);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Web2 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Web2)) ? oldContactCopy.Web2 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @supplement1
            sqlparam = new SqlParameter("@supplement1", SqlDbType.NVarChar, 300);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Supplement1 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Supplement1)) ? oldContactCopy.Supplement1 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @supplement2
            sqlparam = new SqlParameter("@supplement2", SqlDbType.NVarChar, 300);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Supplement2 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Supplement2)) ? oldContactCopy.Supplement2 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @supplement3
            sqlparam = new SqlParameter("@supplement3", SqlDbType.NVarChar, 300);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Supplement3 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Supplement3)) ? oldContactCopy.Supplement3 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @supplement4
            sqlparam = new SqlParameter("@supplement4", SqlDbType.NVarChar, 300);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Supplement4 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Supplement4)) ? oldContactCopy.Supplement4 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @supplement5
            sqlparam = new SqlParameter("@supplement5", SqlDbType.NVarChar, 300);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Supplement5 ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Supplement5)) ? oldContactCopy.Supplement5 : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @fk_supplement1_id
            sqlparam = new SqlParameter("@fk_supplement1_id", SqlDbType.Int);
            sqlparam.Value = ((object)Supplement1ID != null && int.TryParse(Supplement1ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(Supplement1ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.Supplement1ID) || oldContactCopy.Supplement1ID == "0") ? sqlparam.Value : oldContactCopy.Supplement1ID);
            sqlparams.Add(sqlparam);

            // @fk_supplement2_id
            sqlparam = new SqlParameter("@fk_supplement2_id", SqlDbType.Int);
            sqlparam.Value = ((object)Supplement2ID != null && int.TryParse(Supplement2ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(Supplement2ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.Supplement2ID) || oldContactCopy.Supplement2ID == "0") ? sqlparam.Value : oldContactCopy.Supplement2ID);
            sqlparams.Add(sqlparam);

            // @fk_supplement3_id
            sqlparam = new SqlParameter("@fk_supplement3_id", SqlDbType.Int);
            sqlparam.Value = ((object)Supplement3ID != null && int.TryParse(Supplement3ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(Supplement3ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.Supplement3ID) || oldContactCopy.Supplement3ID == "0") ? sqlparam.Value : oldContactCopy.Supplement3ID);
            sqlparams.Add(sqlparam);

            // @fk_supplement4_id
            sqlparam = new SqlParameter("@fk_supplement4_id", SqlDbType.Int);
            sqlparam.Value = ((object)Supplement4ID != null && int.TryParse(Supplement4ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(Supplement4ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.Supplement4ID) || oldContactCopy.Supplement4ID == "0") ? sqlparam.Value : oldContactCopy.Supplement4ID);
            sqlparams.Add(sqlparam);

            // @fk_region_id
            sqlparam = new SqlParameter("@fk_region_id", SqlDbType.Int);
            sqlparam.Value = ((object)RegionID != null && int.TryParse(RegionID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(RegionID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.RegionID) || oldContactCopy.RegionID == "0") ? sqlparam.Value : oldContactCopy.RegionID);
            sqlparams.Add(sqlparam);

            // @district
            sqlparam = new SqlParameter("@district", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(District ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                 sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.District)) ? oldContactCopy.District : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @fk_district_id
            sqlparam = new SqlParameter("@fk_district_id", SqlDbType.Int);
            sqlparam.Value = ((object)DistrictID != null && int.TryParse(DistrictID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(DistrictID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.DistrictID) || oldContactCopy.DistrictID == "0") ? sqlparam.Value : oldContactCopy.DistrictID);
            sqlparams.Add(sqlparam);

            // @username
            sqlparam = new SqlParameter("@username", SqlDbType.VarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Username ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.Username)) ? oldContactCopy.Username : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // @partner
            sqlparam = new SqlParameter("@partner", SqlDbType.Bit);
            sqlparam.Value = Partner;
            sqlparams.Add(sqlparam);

            sqlparam = new SqlParameter("@status_change_date", SqlDbType.DateTime);
            // Status_Change_Date is already a DateTime, so Convert.ToDateTime returns it
            // unchanged; it was set by the constructor, by the ContactStatus setter or by
            // fillFields.
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToDateTime(this.Status_Change_Date));
            sqlparams.Add(sqlparam);

            // NChar(30) is fixed length, so the stored IP is padded with spaces up to 30
            // characters; IP keeps a stored non-empty value when the keep-stored rule is active.
            sqlparam = new SqlParameter("@IP", SqlDbType.NChar, 30);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(IP ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.IP)) ? oldContactCopy.IP : sqlparam.Value);
            sqlparams.Add(sqlparam);

            sqlparam = new SqlParameter("@fk_salutationLong_id", SqlDbType.Int);
            sqlparam.Value = ((object)SalutationLongID != null && int.TryParse(SalutationLongID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(SalutationLongID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null) 
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.SalutationLongID) || oldContactCopy.SalutationLongID == "0") ? sqlparam.Value : oldContactCopy.SalutationLongID);
            sqlparams.Add(sqlparam);

            // @InvestorTypeID
            sqlparam = new SqlParameter("@fk_InvestorType_Id", SqlDbType.Int);
            sqlparam.Value = ((object)InvestorTypeID != null && int.TryParse(InvestorTypeID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(InvestorTypeID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0);
            if (NotOverwriteExistValue && oldContactCopy != null)
                sqlparam.Value = ((string.IsNullOrEmpty(oldContactCopy.InvestorTypeID) || oldContactCopy.InvestorTypeID == "0") ? sqlparam.Value : oldContactCopy.InvestorTypeID);
            sqlparams.Add(sqlparam);

            // @InvestorType
            sqlparam = new SqlParameter("@InvestorType", SqlDbType.NVarChar, 50);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(InvestorType ?? string.Empty);
            if (NotOverwriteExistValue && oldContactCopy != null)
                sqlparam.Value = ((!string.IsNullOrEmpty(oldContactCopy.InvestorType)) ? oldContactCopy.InvestorType : sqlparam.Value);
            sqlparams.Add(sqlparam);

            // A null FamiliarSalutation is sent as false, so "not set" cannot be stored as NULL
            // through this method.
            sqlparam = new SqlParameter("@FamiliarSalutation", SqlDbType.Bit);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(FamiliarSalutation ?? false);
            sqlparams.Add(sqlparam);

            sqlparam = new SqlParameter("@TrackingConfirmation", SqlDbType.Bit);
            sqlparam.Value = Renmenex.Utility.CUDBUtility.__EncodeValue(TrackingConfirmation ?? false);
            sqlparams.Add(sqlparam);

            return sqlparams;
        }
        /// <summary>
        /// For Frontend!
        /// </summary>
        /// <param name="dsResult"></param>
        private void fillFields(ref System.Data.DataSet dsResult)
        {
            // Reads only the first row of the first table; callers check for exactly one row
            // first, except ContactSearch, which throws when the DataSet is empty. A column
            // missing from the row throws ArgumentException, except for the contact id fallback
            // and the three optional columns checked further down.
            System.Data.DataRow row = dsResult.Tables[0].Rows[0];

            // NL_Contact rows carry contact_id. When the row has no such column the indexer
            // throws, and the id is taken from fk_contact_id instead, which lets history rows from
            // _CUB_log_NL_CONTACT load into a Contact.
            try
            {
                 this.ContactID = row["contact_id"].ToString();
            }
            catch
            {
                 this.ContactID = row["fk_contact_id"].ToString();
            }
            
            this.TitleID = row["fk_title_id"].ToString();
            this.FirstName = row["firstname"].ToString();
            this.SurName = row["surname"].ToString();
            this.SalutationID = row["fk_salutation_id"].ToString();
            this.SalutationLongID = row["fk_salutationLong_id"].ToString();
            this.Address1 = row["address_1"].ToString();
            this.Address2 = row["address_2"].ToString();
            this.PostBox = row["postbox"].ToString();
            this.PostalCode = row["postalcode"].ToString();
            this.City = row["city"].ToString();
            this.Region = row["region"].ToString();
            this.CountryCode = row["countrycode"].ToString();
            // Written to the field, so the value from the database keeps any surrounding spaces it
            // has there.
            this.mEmail = row["email"].ToString();
            this.DateOfBirth = row["date_of_birth"].ToString();
            this.SexID = row["fk_sex_id"].ToString();
            this.MaritalStatusID = row["fk_maritalstatus_id"].ToString();
            this.LanguageID = row["fk_language_id"].ToString();
            this.Password = row["password"].ToString();
            this.Phone = row["phone"].ToString();
            this.PhoneCompany = row["phone_company"].ToString();
            this.Fax = row["fax"].ToString();
            this.Mobile = row["mobile"].ToString();
            this.Web = row["web"].ToString();
            this.Company = row["company"].ToString();
            this.CompanyFormation = row["company_formation"].ToString();
            this.PositionID = row["fk_position_id"].ToString();
            this.JobID = row["fk_job_id"].ToString();
            this.BranchID = row["fk_branch_id"].ToString();
            this.DepartementID = row["fk_departement_id"].ToString();
            this.EmployeeID = row["fk_employee_id"].ToString();
            // Status is set directly, so loading never moves Status_Change_Date; that date is
            // taken from the row a few lines below.
            this.mContactStatus = row["fk_contactstatus_id"].ToString();
            this.MailFormatID = row["fk_mailformat_id"].ToString();
            this.LastUserID = row["fk_last_user_id"].ToString();
            this.LastUserDate = row["last_user_date"].ToString();
            this.BounceCounter = row["bounce_counter"].ToString();
            this.Comment = row["comment"].ToString();
            this.Source = row["source"].ToString();
            this.ContactTypeID = row["fk_contacttype_id"].ToString();
            this.SubscriberDate = row["subscriber_date"].ToString();
            // Convert.ToBoolean throws InvalidCastException on a database NULL, so test_recipient
            // and partner must be non-null in every table loaded here.
            this.TestRecipient = Convert.ToBoolean(row["test_recipient"]);
            this.Middlename = row["middlename"].ToString();
            this.JobPosition = row["job_position"].ToString();
            this.Job = row["job"].ToString();
            this.Branch = row["branch"].ToString();
            this.Departement = row["departement"].ToString();
            this.Employee = row["employee"].ToString();
            this.Phone3 = row["phone3"].ToString();
            this.Phone4 = row["phone4"].ToString();
            this.Phone5 = row["phone5"].ToString();
            this.Email2 = row["email2"].ToString();
            this.Web2 = row["web2"].ToString();
            this.Supplement1 = row["supplement1"].ToString();
            this.Supplement2 = row["supplement2"].ToString();
            this.Supplement3 = row["supplement3"].ToString();
            this.Supplement4 = row["supplement4"].ToString();
            this.Supplement5 = row["supplement5"].ToString();
            this.Supplement1ID = row["fk_supplement1_id"].ToString();
            this.Supplement2ID = row["fk_supplement2_id"].ToString();
            this.Supplement3ID = row["fk_supplement3_id"].ToString();
            this.Supplement4ID = row["fk_supplement4_id"].ToString();
            this.RegionID = row["fk_region_id"].ToString();
            this.District = row["district"].ToString();
            this.DistrictID = row["fk_district_id"].ToString();
            this.Username = row["username"].ToString();
            this.Partner = Convert.ToBoolean(row["partner"]);
            this.mCode = row["code"].ToString();
            this.Status_Change_Date = DBTools.ToDateTime(row["status_change_date"]);
            this.IP = row["IP"].ToString();
            this.InvestorTypeID = row["fk_InvestorType_Id"].ToString();
            this.InvestorType = row["InvestorType"].ToString();

            // Version is only present in history rows; loading a plain NL_Contact row leaves the
            // previous Version value in place.
            if (Renmenex.ContentUpdate.UtilCommon.IsExistedColumn(row, "Version"))
            {
                Version = row["Version"].ToString();
            }
            // Like Version, FamiliarSalutation and TrackingConfirmation are assigned only when
            // their column exists and otherwise keep their earlier values.
            if (Renmenex.ContentUpdate.UtilCommon.IsExistedColumn(row, "FamiliarSalutation"))
            {
                string familiarSalutation = row["FamiliarSalutation"].ToString().ToLower();
                FamiliarSalutation = familiarSalutation == "0" || familiarSalutation == "true";
            }
            if (Renmenex.ContentUpdate.UtilCommon.IsExistedColumn(row, "TrackingConfirmation"))
            {
                string trackingConfirmation = row["TrackingConfirmation"].ToString().ToLower();
                TrackingConfirmation = trackingConfirmation == "0" || trackingConfirmation == "true";
            }
        }

        #endregion

        #region Update
        /// <summary>
        /// Updates the actual record
        /// </summary>
        public void Update()
        {
            // Default save path: a real update, with the comparison against the database and the
            // history entry it may trigger.
            Update(false);
        }

        /// <summary>
        /// Updates the actual record
        /// </summary>
        public void Update(bool IsOnlyChangeRequest)
        {
            // Keeps the comparison on; only the change-request switch is chosen by the caller.
            this.Update(IsOnlyChangeRequest, true);
        }
        public void Update(bool IsOnlyChangeRequest, bool checkEqualsWithCurrent)
        {
            // Passes isForceOverwrite as false, so fillParams keeps its normal rules.
            this.Update(IsOnlyChangeRequest, checkEqualsWithCurrent, false);
        }
        /// <summary>
        /// Change-request mode writes only a history entry and leaves NL_Contact untouched. The
        /// normal mode first records the stored version in history when anything differs, then
        /// writes the row through udsp_NL_UpdateContact. With checkEqualsWithCurrent false no
        /// history is written, which the approval methods use after saving history themselves.
        /// </summary>
        public void Update(bool IsOnlyChangeRequest, bool checkEqualsWithCurrent, bool isForceOverwrite)
        {
            if (IsOnlyChangeRequest)
            {
                if (checkEqualsWithCurrent)
                {
                    // EqualsWithCurrent loads a second copy from the database. In change-request
                    // mode the history entry is built from this object, so it holds the proposed
                    // values, not the stored ones.
                    if (!this.EqualsWithCurrent())
                       
                        ChangeAddressInformation(true);
                }
            }
            else 
            {

                if (checkEqualsWithCurrent)
                {
                    // History comes before the update, and ChangeAddressInformation loads a fresh
                    // copy from the database, so the entry keeps the values as they were before
                    // this update overwrites them.
                    if (!this.EqualsWithCurrent())
                        ChangeAddressInformation();
                }

                List<SqlParameter> sqlparams = this.fillParams(isForceOverwrite);

                // Convert.ToInt32 throws for an empty ContactID, so a contact that was never
                // loaded or inserted cannot take this path; Save routes such objects to AddNew.
                sqlparams.Add(new SqlParameter("@contact_id", SqlDbType.Int) { Value = System.Convert.ToInt32(this.ContactID) });

                int result = DB.Execute("udsp_NL_UpdateContact", sqlparams.ToArray());
            }
           
        }
        #endregion

        #region Aktion auf Änderungsanträgen
        /// <summary>
        /// Saves this object's values, the approved change, to history with change_type set, then
        /// writes them to NL_Contact without the comparison step, so no extra Address entry
        /// appears. Any exception returns false, but a history entry written before the failure
        /// stays.
        /// </summary>
        public bool ApproveChangeRequest(bool HasManualChangedValues)
        {
            try
            {
                // useCurrentContact true makes the history entry come from this object rather than
                // from a fresh database load.
                SaveCurrentVersionToHistory((HasManualChangedValues ? ModificationType.ApprovedChangeRequestWithManualChanges : ModificationType.ApprovedChangeRequest), false, true, true);
                Update(false, false);
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Reloads the stored contact, logs it as RevertedChangeRequest and writes the same values
        /// back, so NL_Contact keeps its stored state while history shows the rejection. Errors
        /// return false.
        /// </summary>
        public static bool DenyChangeRequest(int contactID)
        {
            try
            {
                Contact revertedContact = new Contact(contactID.ToString());
                revertedContact.SaveCurrentVersionToHistory(ModificationType.RevertedChangeRequest, false);
                revertedContact.Update(false, false);
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Geânderung auf NULL durch NULL setzen.
        /// id aus _CUB_log_NL_CONTACT.
        /// </summary>
        /// <param name="changeRequestId"></param>
        /// <returns></returns>
        public static bool DeleteTheDeleteRequest(int changeRequestId)
        {
            // Renames the type of one history entry from DeleteContactRequest to
            // DeletedDeleteContactRequest and stamps modified_date. The WHERE clause also requires
            // the current type, so entries of any other type stay unchanged, and the method still
            // returns true when no row matched.
            try
            {
                List<SqlParameter> sqlParams = new List<SqlParameter>();

                // Enum names are stored as text, so these ToString calls must produce exactly the
                // values written by SaveContactDeletionRequestToHistory.
                sqlParams.Add(new SqlParameter("@DeletedModificationType", SqlDbType.NVarChar) { Value = ModificationType.DeletedDeleteContactRequest.ToString() });

                sqlParams.Add(new SqlParameter("@ModificationTypeToDelete", SqlDbType.NVarChar) { Value = ModificationType.DeleteContactRequest.ToString() });

                sqlParams.Add(new SqlParameter("@modified_date", SqlDbType.DateTime) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(DateTime.Now) });

                sqlParams.Add(new SqlParameter("@historyEntryID"
                                                           , changeRequestId));

                string sqlData = string.Format(@"
            UPDATE  _CUB_log_NL_CONTACT
            SET     modified_date = @modified_date, 
					modification_type =@DeletedModificationType
            WHERE     _CUB_log_NL_CONTACT._CUB_log_NL_CONTACT_id = @historyEntryID AND modification_type = @ModificationTypeToDelete ");


                DB.ExecuteNonQuery(sqlData, sqlParams.ToArray());

            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region Aktion auf neuen Kontakten

        /// <summary>
        /// The order matters: AddNew inserts the contact and sets ContactID, which the next three
        /// steps need for history, categories and relinking the pending entry. A failure midway
        /// returns false but leaves the steps already done in place, for example an inserted
        /// contact whose request is still pending.
        /// </summary>
        public bool AcceptNewContactRequest(bool HasManualChangedValues, int historyEntryID)
        {
            try
            {
                // AddNew without the request flag takes the insert path: it generates a code
                // unless the status is "100" and reads the new id from the procedure's output
                // parameter.
                this.AddNew((HasManualChangedValues ? ModificationType.AcceptedNewContactWithManualChanges : ModificationType.AcceptedNewContact));
                this.SaveCurrentVersionToHistory((HasManualChangedValues ? ModificationType.ApprovedChangeRequestWithManualChanges : ModificationType.ApprovedChangeRequest), false, true);
                // Applies the categories and form stored on the pending entry by
                // UpdateLatestAddedHistoryEntryWithCategoriesByEmail; int.Parse relies on the id
                // set by the insert.
                this.SaveCategoriesForAcceptedNewContactRequest(historyEntryID, System.Int32.Parse(this.ContactID));
                if (HasManualChangedValues)
                {
                    // Rewrites the pending entry's fk_contact_id from -5 to the new id and sets
                    // its type, which takes it out of GetNewUnapprovedContactsFromHistory.
                    this.UpdateNewContactRequestInHistoryAsAcceptedWithChanges(historyEntryID);
                }
                else
                {
                    this.UpdateNewContactRequestInHistoryAsAccepted(historyEntryID);
                }
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Expects this object to carry the real contact id and the approved values. It logs them
        /// to history, writes them to NL_Contact without comparison, applies the entry's
        /// categories, then relinks the mutation entry from -44 to the contact and marks it
        /// approved. Errors return false after any completed steps.
        /// </summary>
        public bool AcceptMutatedContactRequest(bool HasManualChangedValues, int historyEntryID)
        {
            try
            {
                SaveCurrentVersionToHistory((HasManualChangedValues ? ModificationType.ApprovedChangeRequestWithManualChanges : ModificationType.ApprovedChangeRequest), false, true);
                
                Update(false, false);
                SaveCategoriesForAcceptedNewContactRequest(historyEntryID, System.Int32.Parse(ContactID));
                if (HasManualChangedValues)
                {
                    this.UpdateMutatedContactRequestInHistoryAsAcceptedWithChanges(historyEntryID);
                }
                else
                {
                    this.UpdateMutatedContactRequestInHistoryAsAccepted(historyEntryID);
                }
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        private void SaveCategoriesForAcceptedNewContactRequest(int historyEntryID, int contactID)
        {
            // A negative history id throws; the accept methods catch it and report false.
            if(historyEntryID < 0)
            {
                throw new Exception("SaveCategoriesForAcceptedNewContactRequest: Can not safe with historyEntryID < 0. historyEntryID = " + historyEntryID);
            }
            string CatTopicID = null;
            int FormID = -1;
           
            List<SqlParameter> sqlParams = new List<SqlParameter>();
            sqlParams.Add(new SqlParameter("HistoryEntryID", historyEntryID));

            // The form id and the category list are those stored on the history entry by
            // UpdateLatestAddedHistoryEntryWithCategoriesByEmail; either can be NULL.
            string sqlQuery = @" SELECT FormIDForContactAddingOnApproval, CategoriesToAddOnApproval
                            FROM _CUB_log_NL_CONTACT 
                            WHERE _CUB_log_NL_CONTACT_id = @HistoryEntryID ";

            SqlDataReader sqldr = DB.ExecuteReader(sqlQuery, sqlParams.ToArray());
            if (sqldr.HasRows)
            {
                if (sqldr.Read())
                {
                    if (!sqldr.IsDBNull(0))
                    {
                        // The cast requires the column to hold an int; when it is NULL, FormID
                        // stays -1 and is passed on as such.
                        FormID = (int)sqldr[0];
                    }
                    if (!sqldr.IsDBNull(1))
                    {
                        CatTopicID = sqldr[1] as string;
                    }
                }
            }
            sqldr.Close();
            string OptInMode = Address.GetOptInMode(FormID);
            // Opt-in mode "2" of the form uses the registration procedures with Checked 0; any
            // other mode, including the one for FormID -1, subscribes directly with Checked 1.
            if (OptInMode == "2")
            {
                saveCategories(CatTopicID, contactID, 0, true, FormID);
            }
            else
            {
                saveCategories(CatTopicID, contactID, 1, false, FormID);
            }
        }

        /// <summary>
        /// CatTopicID is a comma list; "-" entries are skipped and each entry becomes one
        /// subscription call built as command text. With setting individualTopicLanguage "1", an
        /// entry "7:3-4" calls the _Extended procedure for topics 3 and 4 and then the plain
        /// procedure with 7. Otherwise each entry must be an integer; a non-numeric one makes
        /// int.Parse throw and stops the loop, with earlier entries already saved.
        /// </summary>
        public void saveCategories(string CatTopicID, int ContactID, int Checked, bool DOIMode, int FromID)
        {
            if (!string.IsNullOrEmpty(CatTopicID))
            {
                string[] CatTopic = CatTopicID.Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                if (CatTopic.Length > 0)
                {
                    for (int i = 0; i < CatTopic.Length; i++)
                    {
                        if (CatTopic[i].ToString() != "-")
                        {
                            // Trailing colons are removed first, so "7:" becomes "7" and goes
                            // through the plain branch as a single id.
                            CatTopic[i] = CatTopic[i].TrimEnd(":".ToCharArray());
                            if (CatTopic[i].IndexOf(":") > 0 && Renmenex.ContentUpdate.Utility.GetSettingValue("individualTopicLanguage") == "1")
                            {
                                //Make String for Language specific Topics for this Category %LanguageID:TopicID-TopicID-TopicID-TopicID,CatTopicID
                                string[] CatLanguages = CatTopic[i].Split(new char[] { ':' }, StringSplitOptions.RemoveEmptyEntries);
                                if (CatLanguages.Length >= 2)
                                {
                                    // int.Parse rejects non-numeric text and normalizes it, for
                                    // example "007" becomes "7", before the value is joined into
                                    // the command.
                                    string LanguageID = int.Parse(CatLanguages[0]).ToString();
                                    string Topics = CatLanguages[1];

                                    string[] TopicList = Topics.Split(new char[] { '-' }, StringSplitOptions.RemoveEmptyEntries);
                                    foreach (string st in TopicList)
                                    {
                                        if (!DOIMode)
                                            DB.Execute("NL_SaveContactCategoryTopicSubscribe_Extended " + LanguageID + "," + ContactID + "," + Checked + "," + FromID + ", 0, " + int.Parse(st));
                                        else
                                            DB.Execute("NL_SaveContactRegCategoryTopicSubscribe_Extended " + LanguageID + "," + ContactID + "," + Checked + "," + FromID + "," + int.Parse(st));
                                    }
                                    //Make String for Default Language Topic for this Category
                                    if (TopicList.Length > 0)
                                    {
                                        // After the per-topic calls, one call with the leading
                                        // number of the entry is made in the same mode, for the
                                        // same contact, flag and form.
                                        string sSQL = string.Format("{0} {1}, {2}, {3}, {4}",
                                                                     DOIMode == false ? "NL_SaveContactCategoryTopicSubscribe" : "NL_SaveContactRegCategoryTopicSubscribe",
                                                                     LanguageID, ContactID, Checked, FromID);
                                        DB.Execute(sSQL);
                                    }
                                }

                            }
                            else
                            {
                                string sSQL = string.Format("{0} {1}, {2}, {3}, {4}",
                                                             DOIMode == false ? "NL_SaveContactCategoryTopicSubscribe" : "NL_SaveContactRegCategoryTopicSubscribe",
                                                             int.Parse(CatTopic[i]), ContactID, Checked, FromID);
                                DB.Execute(sSQL);
                            }
                        }

                    }
                }
            }
        }

        public static bool RejectContactRequest(int historyEntryID)
        {
            try
            {
                // Marks the entry as RejectedNewContact and moves its fk_contact_id to -1; any
                // exception is reported as false.
                UpdateContactRequestInHistoryAsRejected(historyEntryID);
            }
            catch (Exception)
            {
                return false;
            }

            return true;
        }

        #endregion

        #region GetUnchangedContact, GetChangeRequest...
        /// <summary>
        /// Ungeänderter Kontakt.
        /// </summary>
        /// <param name="ContactID"></param>
        /// <returns></returns>
        public static Contact GetUnchangedContact(int ContactID)
        {
            // A fresh load from NL_Contact; the result's ContactID is "" or "0" when the id
            // matches no row or several.
            return new Contact(ContactID.ToString());
        }

        /// <summary>
        /// Eigenchaften einer Historieeintrag zuweisen, als ob diese das ungeänderter Kontakt wäre.
        /// </summary>
        /// <param name="ContactID"></param>
        /// <param name="ChangeRequestId"></param>
        /// <returns></returns>
        public static Contact GetChangeRequestForContact(int contactId, int ChangeRequestId)
        {
            // Fills from a history entry, then forces status "3" and the real contact id, so a
            // later Save or Update targets NL_Contact row contactId instead of the fk_contact_id
            // held in the entry.
            Contact contact = new Contact();
            contact.FillFromHistoryByHistoryID(ChangeRequestId);
            contact.mContactStatus = "3";//status_id
            contact.ContactID = contactId.ToString();
            return contact;
        }
        #endregion

        #region GetNewContactRequestFromContactHistory

        /// <summary>
        /// ContactID stays what the history row holds, for example -5 for a pending new contact;
        /// AcceptNewContactRequest can then insert it as a new row.
        /// </summary>
        public static Contact GetNewContactRequestFromContactHistory(int id)
        {
            Contact contact = new Contact();
            contact.FillFromHistoryByHistoryID(id);
            return contact;
        }

        #endregion

        #region AddNew


        public void AddNew()
        {
            // Records the insert as an Address change in the session version set by
            // CreateHistorySessionForNewContact.
            this.AddNew(ModificationType.Address);
        }

        public void AddNew(bool saveRequestOnly)
        {
            // Routes the flag to AddNew(ModificationType, bool) with the NewContactRequest type.
            this.AddNew(ModificationType.NewContactRequest, saveRequestOnly);
        }

        public void AddNew(ModificationType modType)
        {
            this.AddNew(modType, false);
        }

        /// <summary>
        /// With saveRequestOnly no NL_Contact row is created: the object is filed only in history
        /// under fk_contact_id -5. Otherwise the contact is inserted, the new id is read back and
        /// the session history version is reset for it.
        /// </summary>
        public void AddNew(ModificationType modType, bool saveRequestOnly)
        {
            if (saveRequestOnly)
            {
                // The id becomes NewContactRequestIDToUse, so the history entry written below is
                // stored under -5, where GetNewUnapprovedContactsFromHistory finds it.
                this.ContactID = NewContactRequestIDToUse;

                List<SqlParameter> sqlparams = this.fillParams();

                SqlParameter param = new SqlParameter("@fk_contact_id", SqlDbType.Int);
                param.Value = this.ContactID;
                sqlparams.Add(param);

                // Writes this object's values to history as a NewContactRequest change request.
                CreateNewContactToApprove();
            }
            else
            {
                // Status "100" keeps mCode untouched; any other status gets a fresh random code
                // before the insert.
                if (mContactStatus != "100")
                    this.generateCode();

                List<SqlParameter> sqlparams = this.fillParams();

                SqlParameter pContactID = new SqlParameter("@contact_id", SqlDbType.Int);
                // The procedure returns the new contact_id through this output parameter.
                pContactID.Direction = ParameterDirection.Output;
                sqlparams.Add(pContactID);

                int result = DB.Execute("udsp_NL_InsertContact", sqlparams.ToArray());

                // The output value is read back from the list entry and becomes the object's id,
                // which later calls such as Save's hash generation and the accept methods depend
                // on.
                this.ContactID = sqlparams[sqlparams.IndexOf(pContactID)].Value.ToString();

                // Prepares the session so the next history write for this contact is treated as
                // version 1 of an Address change.
                this.CreateHistorySessionForNewContact();
            }
        }

        #endregion

        /// <summary>
        /// Liest ob ein Kontakt als Pending lokal erstellt werden soll.
        /// Erstmal lokal, dann kann man mit der Implementierung auch für andere Objekte, wie Termine warten.
        /// </summary>
        /// <returns></returns>
        public static bool CheckCUSettingForEnablePendingNewContacts()
        {
            // Null means "not configured" and gives false; otherwise "1" or "true" in any letter
            // case, ignoring surrounding spaces, enables the feature, so " TRUE " counts and "yes"
            // does not.
            string setting = Renmenex.ContentUpdate.Utility.GetSettingValue(@"EnablePendingNewContacts"); ;

            if (setting == null)
                return false;

            // Any other value, including "0" and "", gives false.
            return (setting.Trim() == "1" || setting.Trim().ToLower() == "true");
        }

        /// <summary>
        /// Liest ob ein Kontakt als Pending lokal erstellt werden soll.
        /// Erstmal lokal, dann kann man mit der Implementierung auch für andere Objekte, wie Termine warten.
        /// </summary>
        /// <returns></returns>
        public static bool CheckCUSettingForEnablePendingContactChanges()
        {
            // Same parsing as the new-contact setting, applied to the separate
            // EnablePendingContactChanges setting.
            string setting = Renmenex.ContentUpdate.Utility.GetSettingValue(@"EnablePendingContactChanges");

            if (setting == null)
                return false;

            return (setting.Trim() == "1" || setting.Trim().ToLower() == "true");
        }

        public void Save()
        {
            // Delegates the update-or-insert choice; the contact hash is then generated for the
            // resulting id. int.Parse throws when ContactID is not numeric.
            this.Save(false);

            ContactHashUtility.Generate(int.Parse(this.ContactID)); 
        }

        /// <summary>
        /// A non-empty ContactID means update, an empty one means insert. The request-only path is
        /// used only when the caller asks for it and the matching setting is on. Search leaves
        /// ContactID "0" after several matches, and "0" counts as set here, so it would lead to an
        /// update of contact_id 0.
        /// </summary>
        public void Save(bool SaveChangeRequestOnly)
        {
            if (!String.IsNullOrEmpty(this.ContactID))
            {
                // NotUpdate only suppresses updates of existing contacts; new contacts are still
                // inserted.
                if (this.NotUpdate) 
                    return;
                this.Update(SaveChangeRequestOnly && Contact.CheckCUSettingForEnablePendingContactChanges());
                this.Updated = true;
                this.Inserted = false;
            }
            else
            {
                // With a pending insert, ContactID becomes "-5" instead of a real id, and the hash
                // below is generated for -5.
                this.AddNew(SaveChangeRequestOnly && Contact.CheckCUSettingForEnablePendingNewContacts());
                this.Updated = false;
                this.Inserted = true;
            }

            // After an insert ContactID holds the new id; after an update it is unchanged.
            ContactHashUtility.Generate(int.Parse(this.ContactID));            
        }

        #region History

        /// <summary>
        /// Fills the fields from the highest history version of the contact; ID is formatted into
        /// the SQL as an integer. TOP (1) returns at most one row, so the several-rows branch never
        /// applies and no entry gives ContactID "".
        /// </summary>
        public DataSet GetLatestHistoryByContactID(int ID)
        {
            DataSet dsResult = new DataSet();
            DB.FillDataset(string.Format("Select TOP (1) * From _CUB_log_NL_CONTACT Where fk_contact_id = {0} ORDER BY version DESC", ID), ref dsResult);
            if (dsResult.Tables[0].Rows.Count == 1)
            {
                fillFields(ref dsResult);
            }
            else
            {
                if (dsResult.Tables[0].Rows.Count > 1)
                {
                    this.ContactID = "0";
                }
                else
                {
                    this.ContactID = "";
                }
            }
            return dsResult;
        }

        /// <summary>
        /// Looks up one history entry by its own id and fills the fields from it; no match sets
        /// ContactID to "".
        /// </summary>
        public void FillFromHistoryByHistoryID(int ID)
        {
            DataSet dsResult = new DataSet();
            DB.FillDataset(string.Format("Select * From _CUB_log_NL_CONTACT Where _CUB_log_NL_CONTACT_id = {0}", ID), ref dsResult);
            if (dsResult.Tables[0].Rows.Count == 1)
            {
                fillFields(ref dsResult);
            }
            else
            {
                if (dsResult.Tables[0].Rows.Count > 1)
                {
                    this.ContactID = "0";
                }
                else
                {
                    this.ContactID = "";
                }
            }
        }

        #endregion

        #region SearchString
        /// <summary>
        /// Generates an SQL String to get all the searched fields
        /// </summary>
        /// <returns>SQL-String for searched</returns>
        public string SearchString()
        {
            // Returns the SQL text that Search would run, built with QuoteLiteral instead of
            // MakeCondition. Unlike Search, it applies every id filter whatever the status. After
            // Clear only SurName "Smith" set yields fk_title_id = '0', fk_salutation_id = '0',
            // fk_contactstatus_id = '2' and so on, so callers have to set unused ids to "-1" or
            // "".
            string subWhere = "";
            if (string.IsNullOrEmpty(ContactID) || mContactStatus == "100")
            {
                // The base condition excludes contact id 0 and below and every status from 99
                // upward; every other filter is appended with AND.
                subWhere = " Where contact_id > 0 AND fk_contactstatus_id < 99 ";

                if (!string.IsNullOrEmpty(mContactStatus) && mContactStatus != "0")
                {
                    if (mContactStatus == "100")
                    {
                        // In status "100" mode mCode carries the wanted status; "" or "-1" there
                        // means no status filter.
                        if (mCode != "" && mCode != "-1")
                        {
                            subWhere += " AND fk_contactstatus_id = '" + QuoteLiteral(mCode) + "'";
                        }
                    }
                    else
                    {
                        subWhere += " AND fk_contactstatus_id = '" + QuoteLiteral(mContactStatus) + "'";
                    }

                }


                if (!string.IsNullOrEmpty(Company))
                {
                    // SplitStringWhere builds the condition for company from the quoted text; the
                    // last argument selects its matching mode, here 2 (postal code uses 1).
                    subWhere += " AND (" + UtilityClass.SplitStringWhere("company", QuoteLiteral(Company), 2) + ")";
                }

                if (!string.IsNullOrEmpty(TitleID) && TitleID != "-1")
                {
                    subWhere += " AND fk_title_id = '" + QuoteLiteral(TitleID) + "'";
                }

                if (!string.IsNullOrEmpty(SalutationID) && SalutationID != "-1")
                {
                    subWhere += " AND fk_salutation_id = '" + QuoteLiteral(SalutationID) + "'";
                }

                if (!string.IsNullOrEmpty(SalutationLongID) && SalutationLongID != "-1")
                {
                    subWhere += " AND fk_salutationLong_id = '" + QuoteLiteral(SalutationLongID) + "'";
                }

                if (!string.IsNullOrEmpty(FirstName))
                {
                    subWhere += " AND (" + UtilityClass.SplitStringWhere("firstname", QuoteLiteral(FirstName), 2) + ")";
                }

                if (!string.IsNullOrEmpty(Middlename))
                {
                    subWhere += " AND (" + UtilityClass.SplitStringWhere("middlename", QuoteLiteral(Middlename), 2) + ")";
                }

                if (!string.IsNullOrEmpty(SurName))
                {
                    subWhere += " AND (" + UtilityClass.SplitStringWhere("surname", QuoteLiteral(SurName), 2) + ")";
                }

                if (!string.IsNullOrEmpty(Address1))
                {
                    // A '*' becomes the SQL wildcard '%' and a trailing '%' is added, so "Main*st"
                    // matches anything starting with "Main" and containing "st" later.
                    subWhere += " AND address_1 like '" + QuoteLiteral(Address1.Replace("*", "%")) + "%' ";
                }

                if (!string.IsNullOrEmpty(Address2))
                {
                    subWhere += " AND address_2 like '" + QuoteLiteral(Address2.Replace("*", "%")) + "%' ";
                }

                if (!string.IsNullOrEmpty(PostalCode))
                {
                    subWhere += " AND (" + UtilityClass.SplitStringWhere("postalcode", QuoteLiteral(PostalCode), 1) + ")";
                }

                if (!string.IsNullOrEmpty(City))
                {
                    subWhere += " AND (" + UtilityClass.SplitStringWhere("city", QuoteLiteral(City), 2) + ")";
                }

                if (!string.IsNullOrEmpty(CountryCode) && CountryCode != "0" && CountryCode != "-1")
                {
                    // Country code filters only on a real code; "0" and "-1" both mean "any".
                    subWhere += " AND CountryCode = '" + QuoteLiteral(CountryCode) + "'";
                }

                if (!string.IsNullOrEmpty(mEmail))
                {
                    subWhere += " AND email like '" + QuoteLiteral(mEmail.Replace("*", "%")) + "%' ";
                }

                if (!string.IsNullOrEmpty(Region))
                {
                    subWhere += " AND (region like '" + QuoteLiteral(Region.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(RegionID) && RegionID != "-1")
                {
                    subWhere += " AND (fk_region_id = '" + QuoteLiteral(RegionID) + "')";
                }

                if (!string.IsNullOrEmpty(District))
                {
                    subWhere += " AND (district like '" + QuoteLiteral(District.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(DistrictID) && DistrictID != "-1")
                {
                    subWhere += " AND (fk_district_id = '" + QuoteLiteral(DistrictID) + "')";
                }

                if (!string.IsNullOrEmpty(Employee))
                {
                    subWhere += " AND (employee like '" + QuoteLiteral(Employee.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(EmployeeID) && EmployeeID != "-1")
                {
                    subWhere += " AND (fk_employee_id = '" + QuoteLiteral(EmployeeID) + "')";
                }

                if (!string.IsNullOrEmpty(DateOfBirth))
                {
                    // Date of birth and company formation are compared exactly as N'' Unicode
                    // literals, without wildcards.
                    subWhere += " AND (date_of_birth = N'" + QuoteLiteral(DateOfBirth) + "')";
                }

                if (!string.IsNullOrEmpty(CompanyFormation))
                {
                    subWhere += " AND (company_formation = N'" + QuoteLiteral(CompanyFormation) + "')";
                }

                if (!string.IsNullOrEmpty(LanguageID) && LanguageID != "-1")
                {
                    subWhere += " AND (fk_language_id = '" + QuoteLiteral(LanguageID) + "')";
                }

                if (!string.IsNullOrEmpty(MailFormatID) && MailFormatID != "-1")
                {
                    subWhere += " AND (fk_mailformat_id = '" + QuoteLiteral(MailFormatID) + "')";
                }

                if (!string.IsNullOrEmpty(JobPosition))
                {
                    subWhere += " AND (job_position like '" + QuoteLiteral(JobPosition.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(PositionID) && PositionID != "-1")
                {
                    subWhere += " AND (fk_position_id = '" + QuoteLiteral(PositionID) + "')";
                }

                if (!string.IsNullOrEmpty(Job))
                {
                    subWhere += " AND (job like '" + QuoteLiteral(Job.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(JobID) && JobID != "-1")
                {
                    subWhere += " AND (fk_job_id = '" + QuoteLiteral(JobID) + "')";
                }

                if (!string.IsNullOrEmpty(Branch))
                {
                    subWhere += " AND (branch like '" + QuoteLiteral(Branch.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(BranchID) && BranchID != "-1")
                {
                    subWhere += " AND (fk_branch_id = '" + QuoteLiteral(BranchID) + "')";
                }

                if (!string.IsNullOrEmpty(Departement))
                {
                    subWhere += " AND (departement like '" + QuoteLiteral(Departement.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(DepartementID) && DepartementID != "-1")
                {
                    subWhere += " AND (fk_departement_id = '" + QuoteLiteral(DepartementID) + "')";
                }

                if (!string.IsNullOrEmpty(InvestorType))
                {
                    // InvestorType has its quotes doubled by an inline Replace rather than
                    // QuoteLiteral, which gives the same doubling.
                    subWhere += " AND (InvestorType like '" + InvestorType.Replace("*", "%").Replace("'", "''") + "%')";
                }

                if (!string.IsNullOrEmpty(InvestorTypeID) && InvestorTypeID != "-1")
                {
                    subWhere += " AND (fk_InvestorType_Id = '" + QuoteLiteral(InvestorTypeID) + "')";
                }

                if (!string.IsNullOrEmpty(Phone))
                {
                    subWhere += " AND (phone like '" + QuoteLiteral(Phone.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(PhoneCompany))
                {
                    subWhere += " AND (phone_company like '" + QuoteLiteral(PhoneCompany.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Phone3))
                {
                    subWhere += " AND (phone3 like '" + QuoteLiteral(Phone3.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Phone4))
                {
                    subWhere += " AND (phone4 like '" + QuoteLiteral(Phone4.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Phone5))
                {
                    subWhere += " AND (phone5 like '" + QuoteLiteral(Phone5.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Mobile))
                {
                    subWhere += " AND (mobile like '" + QuoteLiteral(Mobile.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Web))
                {
                    subWhere += " AND (web like '" + QuoteLiteral(Web.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Web2))
                {
                    subWhere += " AND (web2 like '" + QuoteLiteral(Web2.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Supplement1))
                {
                    subWhere += " AND (supplement1 like '" + QuoteLiteral(Supplement1.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Supplement2))
                {
                    subWhere += " AND (supplement2 like '" + QuoteLiteral(Supplement2.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Supplement3))
                {
                    subWhere += " AND (supplement3 like '" + QuoteLiteral(Supplement3.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Supplement4))
                {
                    subWhere += " AND (supplement4 like '" + QuoteLiteral(Supplement4.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Supplement5))
                {
                    subWhere += " AND (supplement5 like '" + QuoteLiteral(Supplement5.Replace("*", "%")) + "%')";
                }

                if (!string.IsNullOrEmpty(Supplement1ID) && Supplement1ID != "-1")
                {
                    subWhere += " AND (fk_supplement1_id = '" + QuoteLiteral(Supplement1ID) + "')";
                }

                if (!string.IsNullOrEmpty(Supplement2ID) && Supplement2ID != "-1")
                {
                    subWhere += " AND (fk_supplement2_id = '" + QuoteLiteral(Supplement2ID) + "')";
                }

                if (!string.IsNullOrEmpty(Supplement3ID) && Supplement3ID != "-1")
                {
                    subWhere += " AND (fk_supplement3_id = '" + QuoteLiteral(Supplement3ID) + "')";
                }

                if (!string.IsNullOrEmpty(Supplement4ID) && Supplement4ID != "-1")
                {
                    subWhere += " AND (fk_supplement4_id = '" + QuoteLiteral(Supplement4ID) + "')";
                }

                // The contact type filter also picks the sort order: "1" sorts by surname and
                // first name, other types by company, and no type by surname, first name and
                // company.
                if (!string.IsNullOrEmpty(ContactTypeID) && ContactTypeID != "0")
                {
                    subWhere += " AND fk_contacttype_id = '" + QuoteLiteral(ContactTypeID) + "'";
                    if (ContactTypeID != "1")
                        subWhere += " ORDER BY company";
                    else
                        subWhere += " ORDER BY surname, firstname";
                }
                else
                {
                    subWhere += " ORDER BY surname, firstname, company";
                }


            }
            else
            {
                // With an id and a status other than "100", only the id filters and no ORDER BY is
                // added.
                subWhere = " Where contact_id = '" + QuoteLiteral(ContactID) + "'";
            }

            return "Select * From NL_Contact " + subWhere;
        }

        /// <summary>
        /// Doubles single quotes so the value can sit inside a '...' literal, for example "O'Neil"
        /// becomes "O''Neil"; null becomes "". It does not escape LIKE wildcards.
        /// </summary>
        private static string QuoteLiteral(string value)
        {
            return (value ?? string.Empty).Replace("'", "''");
        }

        #endregion

        #region SearchStrings... Search...

        #region Search


        /// <summary>
        /// Searches the Values with the given fields
        /// </summary>
        /// <returns>Result-Dataset for Search</returns>
        public DataSet Search()
        {
            // Wildcard mode: email and supplement 1 and 2 are matched as prefixes instead of
            // exactly.
            return Search(false);
        }

        /// <summary>
        /// Searches the Values with the given fields
        /// </summary>
        /// <returns>Result-Dataset for Search</returns>
        public DataSet Search(bool equal)
        {
            // No identifier columns, so all conditions are AND-ed.
            return Search(null, equal);
        }

        /// <summary>
        /// Searches the Values with the given fields
        /// </summary>
        /// <returns>Result-Dataset for Search</returns>
        public DataSet Search(IList<string> identifierColumns, bool equal)
        {
            // Builds the WHERE clause from every filled field, runs it on NL_Contact and loads the
            // result when exactly one row matches. Id-type filters apply only in status "100"
            // mode, so Clear's "0" defaults do not restrict a normal search. Conditions for
            // columns named in identifierColumns are OR-ed in their own group, which is then
            // AND-ed with the rest.
            DataSet dsResult = new DataSet();


            string subWhere = "";
            string subIdentifierWhere = "";
            string orderChar = "";


            if (string.IsNullOrEmpty(ContactID) || mContactStatus == "100")
            {
                // Same base condition as SearchString; MakeCondition appends each further
                // condition with AND.
                subWhere = " contact_id > 0 AND fk_contactstatus_id < 99 ";

                // After Clear the status is "2", so a default search only finds contacts with
                // status 2 unless the caller sets the status to "" or "0".
                if (!string.IsNullOrEmpty(mContactStatus) && mContactStatus != "0")
                {
                    if (mContactStatus == "100")
                    {
                        if (mCode != "" && mCode != "-1")
                        {
                            MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_contactstatus_id", "=", mCode, false, 0);
                        }
                    }
                    else
                    {
                        MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_contactstatus_id", "=", mContactStatus, false, 0);
                    }

                }


                if (!string.IsNullOrEmpty(Company))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "company", "", Company, true, 2);
                }

                // Title, salutation and the other id filters take effect only in status "100"
                // mode; in any other mode these fields do not limit the result.
                if (!string.IsNullOrEmpty(TitleID) && TitleID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_title_id", "=", TitleID, false, 0);
                }

                if (!string.IsNullOrEmpty(SalutationID) && SalutationID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_salutation_id", "=", SalutationID, false, 0);
                }

                if (!string.IsNullOrEmpty(SalutationLongID) && SalutationLongID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_salutationLong_id", "=", SalutationLongID, false, 0);
                }

                if (!string.IsNullOrEmpty(FirstName))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "firstname", "", FirstName, true, 2);
                }

                if (!string.IsNullOrEmpty(Middlename))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "middlename", "", Middlename, true, 2);
                }

                if (!string.IsNullOrEmpty(SurName))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "surname", "", SurName, true, 2);
                }

                if (!string.IsNullOrEmpty(Address1))
                {
                    // The value is passed with '*' turned into '%' and a '%' appended, and
                    // MakeCondition trims it and doubles quotes, so "Main*" becomes address_1 like
                    // 'Main%%'.
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "address_1", "like", Address1.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Address2))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "address_2", "like", Address2.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(PostalCode))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "postalcode", "", PostalCode, true, 1);
                }

                if (!string.IsNullOrEmpty(City))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "city", "", City, true, 2);
                }

                if (!string.IsNullOrEmpty(CountryCode) && CountryCode != "0" && CountryCode != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "CountryCode", "=", CountryCode, false, 0);
                }

                if (!string.IsNullOrEmpty(mEmail))
                {
                    if (equal)
                    {
                        // Equal mode matches the trimmed address exactly, as the duplicate checks
                        // need.
                        MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "email", "=", mEmail, false, 0);
                    }
                    else
                    {
                        // In the pattern, '_' is bracketed so it matches literally, '*' becomes
                        // '%' and a trailing '%' is added; "a_b*" becomes 'a[_]b%%', which matches
                        // "a_bc" but not "axbc".
                        MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "email", "like", mEmail.Replace("*", "%").Replace("_", "[_]") + "%", false, 0);
                    }
                }

                if (!string.IsNullOrEmpty(Region))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "region", "like", Region.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(RegionID) && RegionID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_region_id", "=", RegionID, false, 0);
                }

                if (!string.IsNullOrEmpty(District))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "district", "like", District.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(DistrictID) && DistrictID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_district_id", "=", DistrictID, false, 0);
                }

                if (!string.IsNullOrEmpty(Employee))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "employee", "like", Employee.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(EmployeeID) && EmployeeID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_employee_id", "=", EmployeeID, false, 0);
                }

                if (!string.IsNullOrEmpty(DateOfBirth))
                {
                    // The final true adds the N prefix, so the date string is compared as a
                    // Unicode literal.
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "date_of_birth", "=", DateOfBirth, false, 0, true);
                }

                if (!string.IsNullOrEmpty(CompanyFormation))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "company_formation", "=", CompanyFormation, false, 0, true);
                }

                if (!string.IsNullOrEmpty(LanguageID) && LanguageID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_language_id", "=", LanguageID, false, 0);
                }

                if (!string.IsNullOrEmpty(MailFormatID) && MailFormatID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_mailformat_id", "=", MailFormatID, false, 0);
                }

                if (!string.IsNullOrEmpty(JobPosition))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "job_position", "like", JobPosition.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(PositionID) && PositionID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_position_id", "=", PositionID, false, 0);
                }

                if (!string.IsNullOrEmpty(Job))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "job", "like", Job.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(JobID) && JobID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_job_id", "=", JobID, false, 0);
                }

                if (!string.IsNullOrEmpty(Branch))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "branch", "like", Branch.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(BranchID) && BranchID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_branch_id", "=", BranchID, false, 0);
                }

                if (!string.IsNullOrEmpty(Departement))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "departement", "like", Departement.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(DepartementID) && DepartementID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_departement_id", "=", DepartementID, false, 0);
                }

                if (!string.IsNullOrEmpty(InvestorTypeID) && InvestorTypeID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_InvestorType_Id", "=", InvestorTypeID, false, 0);
                }

                if (!string.IsNullOrEmpty(InvestorType))
                {
                    // The value here has its quotes doubled before MakeCondition, which doubles
                    // them again.
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "InvestorType", "like", InvestorType.Replace("*", "%").Replace("'", "''") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Phone))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "phone", "like", Phone.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(PhoneCompany))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "phone_company", "like", PhoneCompany.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Phone3))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "phone3", "like", Phone3.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Phone4))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "phone4", "like", Phone4.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Phone5))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "phone5", "like", Phone5.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Mobile))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "mobile", "like", Mobile.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Web))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "web", "like", Web.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Web2))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "web2", "like", Web2.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Supplement1))
                {
                    if (equal)
                    {
                        // Supplement 1 and 2 follow the equal switch like email; supplements 3 to
                        // 5 always use prefix matching.
                        MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "supplement1", "=", Supplement1, false, 0);
                    }
                    else
                    {
                        MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "supplement1", "like", Supplement1.Replace("*", "%") + "%", false, 0);
                    }
                }

                if (!string.IsNullOrEmpty(Supplement2))
                {
                    if (equal)
                    {
                        MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "supplement2", "=", Supplement2, false, 0);
                    }
                    else
                    {
                        MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "supplement2", "like", Supplement2.Replace("*", "%") + "%", false, 0);
                    }
                }

                if (!string.IsNullOrEmpty(Supplement3))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "supplement3", "like", Supplement3.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Supplement4))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "supplement4", "like", Supplement4.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Supplement5))
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "supplement5", "like", Supplement5.Replace("*", "%") + "%", false, 0);
                }

                if (!string.IsNullOrEmpty(Supplement1ID) && Supplement1ID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_supplement1_id", "=", Supplement1ID, false, 0);
                }

                if (!string.IsNullOrEmpty(Supplement2ID) && Supplement2ID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_supplement2_id", "=", Supplement2ID, false, 0);
                }

                if (!string.IsNullOrEmpty(Supplement3ID) && Supplement3ID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_supplement3_id", "=", Supplement3ID, false, 0);
                }

                if (!string.IsNullOrEmpty(Supplement4ID) && Supplement4ID != "-1" && mContactStatus == "100")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_supplement4_id", "=", Supplement4ID, false, 0);
                }

                // Contact type applies in both modes when it is set and not "0", and chooses the
                // ORDER BY appended after the conditions.
                if (!string.IsNullOrEmpty(ContactTypeID) && ContactTypeID != "0")
                {
                    MakeCondition(ref subWhere, ref subIdentifierWhere, identifierColumns, "fk_contacttype_id", "=", ContactTypeID, false, 0);
                    if (ContactTypeID != "1")
                        orderChar = " ORDER BY company";
                    else
                        orderChar = " ORDER BY surname, firstname";
                }
                else
                {
                    orderChar = " ORDER BY surname, firstname, company";
                }

                // With identifier conditions the result is " Where <rest> AND (<a> OR <b>) ORDER
                // BY ..."; for example identifierColumns ["email","surname"] finds a contact that
                // matches either the email or the surname, within the other filters.
                if (!String.IsNullOrEmpty(subIdentifierWhere))
                    subWhere = String.Format(" Where {0} AND ({1}) {2}"
                                                    , subWhere
                                                    , subIdentifierWhere
                                                    , orderChar
                                            );
                else
                    subWhere = String.Format(" Where {0} {1}"
                                                   , subWhere
                                                   , orderChar
                                           );

            }
            else
            {
                // Id lookup: only the quoted contact_id, regardless of any other field.
                subWhere = " Where contact_id = '" + QuoteLiteral(ContactID) + "'";
            }
          
            DB.FillDataset("Select * From NL_Contact " + subWhere, ref dsResult);

            // Exactly one row fills the fields; several rows leave the criteria in place and set
            // ContactID to "0"; none sets it to "". Callers test ContactID for the outcome, and
            // Save treats "0" as an existing id.
            if (dsResult.Tables[0].Rows.Count == 1)
            {
                fillFields(ref dsResult);

                // The snapshot is taken after fillFields, so it holds the stored values that
                // fillParams compares against.
                if (NotOverwriteExistValue)
                    oldContactCopy = this.DeepCopy();
            }
            else
            {
                if (dsResult.Tables[0].Rows.Count > 1)
                {
                    this.ContactID = "0";
                }
                else
                {
                    this.ContactID = "";
                }
            }

            return dsResult;
        }

        /// <summary>
        /// Loads the contact that belongs to the given public hash value and IP address
        /// </summary>
        /// <param name="hashValue">hash value</param>
        /// <param name="ipAddress">IP address of the caller</param>
        public void SearchByHashValue(string hashValue, string ipAddress)
        {
            // "::1" is the IPv6 loopback address; it is rewritten to the IPv4 form before the
            // lookup by hash and IP.
            if (ipAddress == "::1")
                ipAddress = "127.0.0.1";

            SqlParameter[] sqlparams = new SqlParameter[2];
            sqlparams[0] = new SqlParameter() { ParameterName = "@hash", SqlValue = hashValue };
            sqlparams[1] = new SqlParameter() { ParameterName = "@ipAddress", SqlValue = ipAddress };

            DataSet dsResult = DB.GetDatasetSP("udsp_CONT_Get_By_HashIP", sqlparams);

            // The object is filled only for exactly one row; otherwise it keeps its previous
            // values, including ContactID, and the caller cannot tell from it that the lookup
            // failed.
            if (dsResult.Tables.Count > 0 && dsResult.Tables[0].Rows.Count == 1)
            {
                fillFields(ref dsResult);
            }
        }

        /// <summary>
        /// Trims the value, doubles its quotes and builds either a SplitStringWhere condition or
        /// "field op N'val'" (N only when isUnicodeCompare is set). The condition goes into the
        /// identifier group with OR, or into the main clause with AND, for example email like 'a%'
        /// appended as " AND email like 'a%' ".
        /// </summary>
        private void MakeCondition(ref string sqlWhere, ref string sqlIdentifierWhere, IList<string> identifierColumns, string fieldName, string operatorCondition, string val, bool isSplitStringWhere, int dataType, bool isUnicodeCompare = false)
        {
            val = !String.IsNullOrEmpty(val) ? val.Trim().Replace("'", "''") : ""; 
                                          
            // Empty for ordinary fields, which leaves a double space in the condition, such as
            // "email =  'x'"; SQL ignores that.
            string unicodeCharacter = isUnicodeCompare ? "N" : "";

            string condition = "";
            
            if (isSplitStringWhere)
                condition = "(" + UtilityClass.SplitStringWhere(fieldName, val, dataType) + ")";
            else
                condition = string.Format("{0} {1} {2}'{3}'", fieldName, operatorCondition, unicodeCharacter, val);

            // The first condition of a group is added without a leading AND or OR, so an empty
            // group never starts with an operator.
            if (IsIdentifierColumn(identifierColumns, fieldName))
                sqlIdentifierWhere = sqlIdentifierWhere + (string.IsNullOrEmpty(sqlIdentifierWhere) ? condition : string.Format(" OR {0} ", condition));
            else
                sqlWhere = sqlWhere + (string.IsNullOrEmpty(sqlWhere) ? condition : string.Format(" AND {0} ", condition));
        }

        /// <summary>
        /// Column names compare case-insensitively, so "Email" in the list matches the "email"
        /// field; a null or empty list means no OR group.
        /// </summary>
        private bool IsIdentifierColumn(IList<string> identifierColumns, string column)
        {
            if (identifierColumns == null || identifierColumns.Count == 0)
                return false;

            foreach (string identifierCol in identifierColumns)
            {
                if (identifierCol.Equals(column, StringComparison.OrdinalIgnoreCase))
                    return true;
            }
            return false;
        }

        /// <summary>
        /// Searches an individual Field of a Contact
        /// </summary>
        /// <param name="searchField">Search-Field</param>
        /// <param name="searchValue">Value to be searched</param>
        /// <returns>DataSet with the search result</returns>
        public DataSet SearchField(string searchField, string searchValue)
        {
            // searchField is placed into the SQL text as given, so it has to be a column
            // expression of NL_Contact. The value goes in as a parameter and is used with LIKE
            // exactly as passed, with no wildcard added. A null ContactTypeID is sent as NULL,
            // which matches no rows.
            SQLString = string.Format("Select * From NL_Contact Where {0} like @SearchValue And fk_contacttype_id = @ContactTypeID AND fk_contactstatus_id < 99 ORDER BY surname, firstname, company", searchField);
            return DB.GetDataset(SQLString, new SqlParameter("@SearchValue", searchValue ?? string.Empty), new SqlParameter("@ContactTypeID", (object)this.ContactTypeID ?? DBNull.Value));
        }

        /// <summary>
        /// Searches a contact and returns a Dataset with the contact
        /// </summary>
        /// <param name="DSContact">Dataset of the Contact</param>

        public void ContactSearch(DataSet DSContact)
        {
            // Fills from the first row of the first table and throws when the DataSet has no rows.
            fillFields(ref DSContact);
        }

        /// <summary>
        /// Get Contacts with History
        /// </summary>
        /// <param name="ProductTrueID"></param>
        /// <param name="ProductFalseID"></param>
       /// <returns></returns>
        public DataSet ProductContact(string ProductTrueID, string ProductFalseID)
        {
            // Lists contacts below status 99 that have orders. ProductTrueID keeps only contacts
            // with an order line of status 3 for one of those products; ProductFalseID drops
            // contacts with any order line for those products. An empty string turns either filter
            // off.
            DataSet dsResult = new DataSet();

            string sSql = @"SELECT DISTINCT 
                      SHOP_ORDER.contact_id, NL_CONTACT.surname, NL_CONTACT.firstname, NL_CONTACT.address_1, NL_CONTACT.city, NL_CONTACT.email, 
                      NL_CONTACT.company, NL_CONTACT.fk_contacttype_id
                      FROM SHOP_ORDER INNER JOIN
                      SHOP_ORDER_PRODUCT ON SHOP_ORDER.order_id = SHOP_ORDER_PRODUCT.order_id INNER JOIN
                      NL_CONTACT ON SHOP_ORDER.contact_id = NL_CONTACT.contact_id where nl_contact.fk_contactstatus_id < 99 ";
            if (ProductTrueID != "")
            {
                sSql += @" and (SHOP_ORDER.contact_id IN (SELECT DISTINCT SHOP_ORDER.contact_id
                            FROM SHOP_ORDER INNER JOIN SHOP_ORDER_PRODUCT ON SHOP_ORDER.order_id = SHOP_ORDER_PRODUCT.order_id ";
                // Commas become semicolons before SplitStringWhere builds the product id
                // condition, with mode 3.
                sSql = sSql + " WHERE (SHOP_ORDER_PRODUCT.status = 3 AND " + UtilityClass.SplitStringWhere("SHOP_ORDER_PRODUCT.product_id", ProductTrueID.Replace(",", ";"), 3) + ")))";
            }

            if (ProductFalseID != "")
            {
                sSql += @" AND (SHOP_ORDER.contact_id NOT IN (SELECT DISTINCT SHOP_ORDER.contact_id
                            FROM SHOP_ORDER INNER JOIN SHOP_ORDER_PRODUCT ON SHOP_ORDER.order_id = SHOP_ORDER_PRODUCT.order_id ";
                sSql = sSql + " WHERE (" + UtilityClass.SplitStringWhere("SHOP_ORDER_PRODUCT.product_id", ProductFalseID.Replace(",", ";"), 3) + ")))";
            }
            DB.FillDataset(sSql, ref dsResult);
            return dsResult;
        }

        #endregion
        #endregion
        /// <summary>
        /// Assign category-topics to the searched contacts /employees / companies
        /// </summary>
        /// <param name="DSSearch">contact Dataset</param>
        /// <param name="CatTopicID">category-topics</param>
        public void SetContactCategories(DataSet DSSearch, int CatTopicID, int Type)
        {
            // Assigns the category topic to each row in DSSearch according to Type: 1 to the row's
            // Employees, 2 to its Employers, 3 and 4 to those plus the row itself, and any other
            // value to the row only. Each failed assignment is ignored and the loop continues.
            switch (Type)
            {
                case 1:		// nur Personen
                    for (int i = 0; i < DSSearch.Tables[0].Rows.Count; i++)
                    {
                        // Load replaces this object's fields for every row, so after the call the
                        // instance holds the last contact in DSSearch rather than its earlier
                        // state.
                        this.Load(DSSearch.Tables[0].Rows[i]["contact_id"].ToString());
                        foreach (Contact item in Employees)
                        {
                            try
                            {
                                // The ids are joined into the command text; the trailing 1 is the
                                // flag passed to NL_SaveContactCategoryTopic, and 0 is passed only
                                // by setCategoryTopicIDWithDoubleOptIn.
                                DB.Execute("NL_SaveContactCategoryTopic " + CatTopicID + "," + item.ContactID + ",1");
                            }
                            catch
                            {
                            }
                        }
                    }
                    break;
                case 2:		// nur Firmen
                    for (int i = 0; i < DSSearch.Tables[0].Rows.Count; i++)
                    {
                        this.Load(DSSearch.Tables[0].Rows[i]["contact_id"].ToString());
                        foreach (Contact item in Employers)
                        {
                            try
                            {
                                DB.Execute("NL_SaveContactCategoryTopic " + CatTopicID + "," + item.ContactID + ",1");
                            }
                            catch
                            {
                            }
                        }
                    }
                    break;
                case 3:		// Firmen und Personen
                    for (int i = 0; i < DSSearch.Tables[0].Rows.Count; i++)
                    {
                        this.Load(DSSearch.Tables[0].Rows[i]["contact_id"].ToString());
                        foreach (Contact item in Employees)
                        {
                            try
                            {
                                DB.Execute("NL_SaveContactCategoryTopic " + CatTopicID + "," + item.ContactID + ",1");
                            }
                            catch
                            {
                            }
                        }
                        try
                        {
                            // The row's own contact gets the topic after its related contacts, in
                            // the same protected way.
                            DB.Execute("NL_SaveContactCategoryTopic " + CatTopicID + "," + DSSearch.Tables[0].Rows[i]["contact_id"].ToString() + ",1");
                        }
                        catch
                        {
                        }
                    }
                    break;
                case 4:		// Firmen und Personen
                    for (int i = 0; i < DSSearch.Tables[0].Rows.Count; i++)
                    {
                        this.Load(DSSearch.Tables[0].Rows[i]["contact_id"].ToString());
                        foreach (Contact item in Employers)
                        {
                            try
                            {
                                DB.Execute("NL_SaveContactCategoryTopic " + CatTopicID + "," + item.ContactID + ",1");
                            }
                            catch
                            {
                            }
                        }
                        try
                        {
                            DB.Execute("NL_SaveContactCategoryTopic " + CatTopicID + "," + DSSearch.Tables[0].Rows[i]["contact_id"].ToString() + ",1");
                        }
                        catch
                        {
                        }
                    }
                    break;
                default:		// Alle aus der Datenbank
                    for (int i = 0; i < DSSearch.Tables[0].Rows.Count; i++)
                    {
                        try
                        {
                            DB.Execute("NL_SaveContactCategoryTopic " + CatTopicID + "," + DSSearch.Tables[0].Rows[i]["contact_id"].ToString() + ",1");
                        }
                        catch
                        {
                        }
                    }
                    break;
            }
        }
        /// <summary>
        /// Checks password for webBrowser
        /// </summary>
        /// <param name="ContactID">ContactID</param>
        /// <param name="Code">contact web login code</param>
        /// <returns>Checked contact ID</returns>
        public string checkPermission(string ContactID, string Code)
        {
            // Returns the id only when exactly one contact has this code and id with status 3; no
            // match and several matches both give "0".
            SqlDataReader sqldr;
            int i = 0;
            string return_contactID = "";
            SqlParameter[] sqlparamChk = new SqlParameter[2];

            sqlparamChk[0] = new SqlParameter("@Code", Code);
            sqlparamChk[1] = new SqlParameter("@ContactID", ContactID);
            string sc = "SELECT contact_id FROM NL_CONTACT WHERE (code = @Code AND contact_id=@ContactID AND fk_contactstatus_id=3)";
            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            while (sqldr.Read())
            {
                i = i + 1;
                return_contactID = sqldr["contact_id"].ToString();
            }

            if (i != 1)
            {
                return_contactID = "0";
            }
            sqldr.Close();
            return return_contactID;
        }

    
  
        #region Search
        /// <summary>
        /// Searches the Contact via Email
        /// </summary>
        /// <param name="email">E-Mail</param>
        /// <returns>retrieved contacts in a dataset</returns>
        public DataSet SearchByEmail(string email)
        {
            // Runs through SqlHelper on this.Connection instead of the DB helper, and matches the
            // trimmed email exactly against contacts below status 99; a null email throws on Trim.
            SQLString = "Select * From NL_Contact Where email = @email AND fk_contactstatus_id < 99";

            SqlParameter[] sqlparamChk = new SqlParameter[1];

            sqlparamChk[0] = new SqlParameter("@email", SqlDbType.NVarChar, 128);
            sqlparamChk[0].Value = email.Trim();

            return SqlHelper.ExecuteDataset(this.Connection, CommandType.Text, SQLString, sqlparamChk);

        }
        /// <summary>
        /// Searches the a contact via an email that Starts with selected values
        /// so as to mark if the email to be updated is taken by other contact email
        /// </summary>
        /// <param name="searchField">Field to be searched</param>
        /// <param name="searchValue">Value to be searched</param>
        /// <returns>DataSet with the search result</returns>
        public DataSet SearchUpdateField(string searchField, string searchValue)
        {
            DataSet dsResult = new DataSet();
            // Prefix search: '_' is bracketed to match literally, quotes are doubled and '%' is
            // appended; searchField goes into the SQL text unchanged.
            SQLString = "Select * From NL_Contact Where " + searchField + " like '" + searchValue.Replace("_", "[_]").Replace("'", "''") + "%' AND fk_contactstatus_id < 99";
            DB.FillDataset(SQLString, ref dsResult);
            return dsResult;
        }


        #region SelectWhere  Two values
        /// <summary>
        /// Only 2 Fields with Table
        /// </summary>
        /// <param name="Table"></param>
        /// <param name="FieldOne"></param>
        /// <param name="ValueOne"></param>
        /// <param name="FieldTwo"></param>
        /// <param name="ValueTwo"></param>
        /// <returns></returns>
        public DataSet SelectWhereOneInt(string Table, string FieldOne, int ValueOne)
        {
            DataSet dsResult = new DataSet();
            // The table and column names go into the SQL text unchanged; only the integer value is
            // generated by code.
            SQLString = "SELECT * FROM " + Table + " WHERE (" + FieldOne + " = " + ValueOne + ")";
            DB.FillDataset(SQLString, ref dsResult);
            return dsResult;
        }

        public DataSet SelectWhereTwoInt(string Table, string FieldOne, int ValueOne, string FieldTwo, int ValueTwo)
        {
            DataSet dsResult = new DataSet();
            // Two equality conditions combined with AND, built the same way as in
            // SelectWhereOneInt.
            SQLString = "SELECT * FROM " + Table + " WHERE (" + FieldOne + " = " + ValueOne + ") AND (" + FieldTwo + " = " + ValueTwo + ")";
            DB.FillDataset(SQLString, ref dsResult);
            return dsResult;
        }
        #endregion


        /// <summary>
        /// Searches the Contact with his Code
        /// </summary>
        /// <param name="Code">Contact-Code</param>
        public string SearchID(string Code)
        {
            // Finds the contact with this code and a status up to 8. The code is embedded as an
            // N'' literal with quotes doubled.
            return DB.GetScalar("SELECT contact_id FROM NL_CONTACT WHERE (code = N'" + (Code ?? string.Empty).Replace("'", "''") + "' AND fk_contactstatus_id <= 8)").ToString();
        }

        #endregion

        #region Delete
        public void Delete()
        {

        }
        #endregion

        /// <summary>
        /// Holt den aktuellstens Hitorie-Eintrag and aktualisiert Kategorien und Ansprache
        /// erfasungs Formular.
        /// </summary>
        /// <param name="eMail"></param>
        public void UpdateLatestAddedHistoryEntryWithCategoriesByEmail(string eMail, int formID, string categoriesList)
        {
            // Stores the form and category list on the newest history entry for this email, where
            // the accept methods read them later through
            // SaveCategoriesForAcceptedNewContactRequest. An empty email throws; an empty list
            // returns without changing anything.
            if (String.IsNullOrEmpty(eMail))
            {
                throw new Exception("eMail can not be null or empty in Contact.UpdateLatestAddedHistoryEntryWithCategoriesByEmail()");
            }

            if (String.IsNullOrEmpty(categoriesList))
            {
                return;
            }
            List<SqlParameter> sqlParams = new List<SqlParameter>();
            sqlParams.Add(new SqlParameter("Email", eMail));
            sqlParams.Add(new SqlParameter("FormID", formID));
            // Leading and trailing commas are removed, so ",3,5," is stored as "3,5".
            sqlParams.Add(new SqlParameter("Categories", categoriesList.Trim(new Char[] { ',' })));

            // The target is the entry with the highest id for this email, whatever its type or
            // fk_contact_id.
            string sqlText = @" UPDATE _CUB_log_NL_CONTACT 
                            SET FormIDForContactAddingOnApproval = @FormID, CategoriesToAddOnApproval = @Categories 
                            WHERE _CUB_log_NL_CONTACT_id = (select MAX(lNLC._CUB_log_NL_CONTACT_id) from _CUB_log_NL_CONTACT as lNLC where (lNLC.email = @Email) ) ";

            DB.ExecuteNonQuery(sqlText, sqlParams.ToArray());
        }

        #region Contact -> Topic
        public void AddTopicID(int topicID)
        {
            SqlDataReader sqldr;
            string CategoriesTopicsID = "";
            // Finds a categories_topics_id for the topic; with several categories linking the same
            // topic, only the first row read is used.
            string sql = "SELECT  NL_CATEGORIES_TOPICS.categories_topics_id FROM NL_CATEGORIES_TOPICS INNER JOIN "
                            + "   NL_TOPICS ON NL_CATEGORIES_TOPICS.fk_topics_id = NL_TOPICS.topics_id WHERE NL_TOPICS.topics_id ="
                            + topicID.ToString();

            sqldr = DB.ExecuteReader(sql);
            if (sqldr.Read())
            {
                CategoriesTopicsID = sqldr["categories_topics_id"].ToString();
            }
            sqldr.Close();
            // Without a link nothing is saved; otherwise the contact is subscribed with flag 1
            // through NL_SaveContactCategoryTopic.
            if (CategoriesTopicsID != "")
            {
                sql = "NL_SaveContactCategoryTopic " + CategoriesTopicsID + "," + this.ContactID + ",1";
                DB.Execute(sql);
            }
        }

        public void setCategoryTopicID(string categoryID, string topicName)
        {
            // Resolves the topic id from its name within the category, then subscribes this
            // contact with flag 1.
            string topicID = Categories.getTopicID(topicName, categoryID);
            string sSql;
            sSql = "NL_SaveContactCategoryTopic " + topicID + "," + this.ContactID + ",1";
            DB.Execute(sSql);
        }

        public void setCategoryTopicIDWithDoubleOptIn(string categoryID, string topicName)
        {
            // Same lookup as setCategoryTopicID, but passes flag 0 to the procedure.
            string topicID = Categories.getTopicID(topicName, categoryID);
            string sSql;
            sSql = "NL_SaveContactCategoryTopic " + topicID + "," + this.ContactID + ",0";
            DB.Execute(sSql);
        }

        #endregion

        #region Contact Category Topic Handling

        public bool HandleCategoriesTopicsSubscription(string _aCategory, string _aTopic, int _aContactId, int _aFormId, Subscription _aSubscription)
        {
            // Resolves the category-topic id from the two names; the other overloads accept ids or
            // mixed forms and all end in the same call.
            int catTopicId = Categories.GetCategoryTopicIdByCategoryTopic(_aCategory, _aTopic);
            return HandleCategoriesTopicsSubscritionByCategoryTopicId(catTopicId, _aContactId, _aFormId, _aSubscription);
        }

        public bool HandleCategoriesTopicsSubscription(int _aCategoryId, int _aTopicId, int _aContactId, int _aFormId, Subscription _aSubscription)
        {
            int catTopicId = Categories.GetCategoryTopicIdByCategoryTopic(_aCategoryId, _aTopicId);
            return HandleCategoriesTopicsSubscritionByCategoryTopicId(catTopicId, _aContactId, _aFormId, _aSubscription);
        }

        public bool HandleCategoriesTopicsSubscription(int _aCategoryId, string _aTopic, int _aContactId, int _aFormId, Subscription _aSubscription)
        {
            int catTopicId = Categories.GetCategoryTopicIdByCategoryTopic(_aCategoryId, _aTopic);
            return HandleCategoriesTopicsSubscritionByCategoryTopicId(catTopicId, _aContactId, _aFormId, _aSubscription);
        }

        public bool HandleCategoriesTopicsSubscription(string _aCategory, int _aTopicId, int _aContactId, int _aFormId, Subscription _aSubscription)
        {
            int catTopicId = Categories.GetCategoryTopicIdByCategoryTopic(_aCategory, _aTopicId);
            return HandleCategoriesTopicsSubscritionByCategoryTopicId(catTopicId, _aContactId, _aFormId, _aSubscription);
        }

        /// <summary>
        /// Passes the ids and the subscription value to the procedure; the contact id travels as
        /// NVarChar(100), the form id as SmallInt and the enum value as TinyInt 0 or 1. Returns
        /// false on any error after appending its message to ErrorMeassage.
        /// </summary>
        public bool HandleCategoriesTopicsSubscritionByCategoryTopicId(int _aCategoryTopicId, int _aContactId, int _aFormId, Subscription _aSubscription)
        {
            try
            {
                SqlParameter[] sqlparams = new SqlParameter[4];

                sqlparams[0] = new SqlParameter("@aCategoryTopicId", SqlDbType.Int);
                sqlparams[0].Value = _aCategoryTopicId;

                sqlparams[1] = new SqlParameter("@aContactId", SqlDbType.NVarChar, 100);
                sqlparams[1].Value = _aContactId;

                sqlparams[2] = new SqlParameter("@aFormId", SqlDbType.SmallInt);
                sqlparams[2].Value = _aFormId;

                sqlparams[3] = new SqlParameter("@aSubscription", SqlDbType.TinyInt);
                sqlparams[3].Value = _aSubscription;
                
                DB.Execute("udsp_NL_SaveCategoryTopicSubscribeByCategoryTopicIdContactIdFormIdSubscription", sqlparams);
                return true;
            }
            catch (Exception ex)
            {
                #region ErrorMeassage
                // Messages accumulate with a prefix and line breaks, so several failures on one
                // instance are all kept.
                this.ErrorMeassage = this.ErrorMeassage + "__HandleCategoriesTopicsSubscribeByCategoryTopicId: " + Environment.NewLine + ex.Message + Environment.NewLine;
                #endregion
                return false;
            }
        }
        #endregion

        #region Categories

        /// <summary>
        /// Returns a list of sorted Fieldnames that are PRIVATE
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        private static SortedList GetFieldCollection(string fieldToCheck)
        {
            // Maps each formfield name to the bool in column fieldToCheck. SortedList orders by
            // key, so the ORDER BY fieldposition is lost. A duplicate formfield name makes Add
            // throw ArgumentException, and a NULL flag makes the bool cast throw.
            DataSet dsFields = new DataSet();
            SortedList slFields = new SortedList();

            DB.FillDataset("Select * From NL_Formfield Order by fieldposition "
                                     , ref dsFields);

            for (int i = 0; i < dsFields.Tables[0].Rows.Count; i++)
            {
                slFields.Add(dsFields.Tables[0].Rows[i]["formfield"].ToString(),
                             (bool)dsFields.Tables[0].Rows[i][fieldToCheck]);
            }
            return slFields;
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are PRIVATE
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList PrivateFields()
        {
            // This and the following static methods differ only in the flag column they pass to
            // GetFieldCollection.
            return GetFieldCollection("admin_private");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are Company
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList CompanyFields()
        {
            return GetFieldCollection("admin_company");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are Web
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList WebFields()
        {
            return GetFieldCollection("web");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are SEARCHABLE by Employer
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList SearchCompanyFields()
        {
            return GetFieldCollection("admin_company_search");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are SEARCHABLE by Employ
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList SearchPrivateFields()
        {
            return GetFieldCollection("admin_private_search");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are SEARCHABLE by Web
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList SearchWebFields()
        {
            return GetFieldCollection("web_search");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are OBLIGATORY by Web
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList ObligatoryWebFields()
        {
            return GetFieldCollection("web_obligatory");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are OBLIGATORY by Web
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public DataSet ObligatoryWebFieldsDS()
        {
            // Unlike the SortedList methods, this keeps the panel and fieldposition order because
            // it returns the rows themselves.
            DataSet dsFields = new DataSet();

            SQLString = "Select formfield, web_obligatory From NL_Formfield ORDER BY panel, fieldposition";
            DB.FillDataset(SQLString, ref dsFields);

            return dsFields;
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are OBLIGATORY by Employ
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList ObligatoryPrivateFields()
        {
            // Reads the admin_private_obligatory flag for each form field.
            return GetFieldCollection("admin_private_obligatory");
        }

        /// <summary>
        /// Returns a list of sorted Fieldnames that are OBLIGATORY by Employer
        /// </summary>
        /// <returns>List of Fieldnames</returns>
        public static SortedList ObligatoryCompanyFields()
        {
            // Reads the admin_company_obligatory flag for each form field.
            return GetFieldCollection("admin_company_obligatory");
        }
        #endregion

        /// <summary>
        /// Returns the parent ContactID
        /// </summary>
        /// <param name="ChildContactID">Child's Contact ID</param>
        public string getParentRelation(string ChildContactID)
        {
            // Each row overwrites the result, so with several parents the last one read is
            // returned, formatted as "(17) " for parent 17; no parent gives "".
            SqlDataReader sqldr;

            string Parent_ContactID = "";
            SqlParameter[] sqlparamChk = new SqlParameter[1];

            sqlparamChk[0] = new SqlParameter("@ChildID", ChildContactID);
            string sc = "SELECT parent_contact_id FROM NL_RELATION WHERE(child_contact_id = @ChildID)";

            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            while (sqldr.Read())
            {
                Parent_ContactID = "(" + sqldr["parent_contact_id"].ToString() + ") ";
            }

            sqldr.Close();
            return Parent_ContactID;
        }

        public string getTopParentRelation(string ChildContactID)
        {
            SqlDataReader sqldr;

            string Parent_ContactID = "";
            SqlParameter[] sqlparamChk = new SqlParameter[1];

            sqlparamChk[0] = new SqlParameter("@ChildID", ChildContactID);
            // TOP 1 without ORDER BY gives one parent chosen by the database, in the same "(id) "
            // format.
            string sc = "SELECT TOP 1 parent_contact_id FROM NL_RELATION WHERE(child_contact_id = @ChildID)";

            sqldr = DB.ExecuteReader(sc, sqlparamChk);

            while (sqldr.Read())
            {
                Parent_ContactID = "(" + sqldr["parent_contact_id"].ToString() + ") ";
            }

            sqldr.Close();
            return Parent_ContactID;
        }

        /// <summary>
        /// Returns all email media related to a contact
        /// </summary>
        /// <param name="contactID">ContactID</param>
        public DataSet searchMedia(string contactID)
        {
            DataSet dsResult = new DataSet();

            List<SqlParameter> listParam = new List<SqlParameter>();
            // The id is converted with ToInt64 and sent as an Int parameter; a non-numeric
            // contactID throws FormatException.
            listParam.Add(new SqlParameter("@fk_contact_id", SqlDbType.Int) { Value = System.Convert.ToInt64(contactID) });
            dsResult = DB.GetDatasetSP("NL_SelectMedia"
                                       , listParam.ToArray());

            return dsResult;
        }

        /// <summary>
        ///  Searches an individual Field of a Contact 
        /// </summary>
        /// <param name="searchField">Search-Field</param>
        /// <param name="searchValue">Value to be searched</param>
        /// <returns>DataSet with the search result</returns>
        public DataSet searchContactMedia(string mediaID, string contactID)
        {
            DataSet dsResult = new DataSet();

            string subWhere = "";


            // Both ids are embedded as quoted literals; the result lists the link rows between
            // this contact and media item.
            subWhere = " WHERE (fk_contact_id = '" + QuoteLiteral(contactID) + "') AND (fk_media_id = '" + QuoteLiteral(mediaID) + "' )";

            SQLString = "SELECT * FROM NL_CONTACT_MEDIA " + subWhere;
            DB.FillDataset(SQLString, ref dsResult);

            return dsResult;
        }

        /// <summary>
        ///  Searches an individual Field of a Contact 
        /// </summary>
        /// <param name="mediaID">mediaID</param>
        /// <param name="contactID">contactID</param>
        public void saveMedia(string mediaID, string contactID)
        {

            SqlParameter[] sqlparams = new SqlParameter[2];

            sqlparams[0] = new SqlParameter("@fk_contact_id", SqlDbType.Int);
            // Both ids must be numeric; the link is created by NL_InsertMedia.
            sqlparams[0].Value = System.Convert.ToInt64(contactID);

            sqlparams[1] = new SqlParameter("@fk_media_id", SqlDbType.Int);
            sqlparams[1].Value = System.Convert.ToInt64(mediaID);

            int result = DB.Execute("NL_InsertMedia", sqlparams);

        }

        /// <summary>
        ///  Remove media to a contact media data 
        /// </summary>
        /// <param name="contactID">contactID</param>
        public void deleteMedia(string mediaID, string contactID)
        {
            SqlParameter[] sqlparams = new SqlParameter[2];

            sqlparams[0] = new SqlParameter("@fk_contact_id", SqlDbType.Int);
            // Removes the link through NL_DeleteMedia, with the same numeric requirement as
            // saveMedia.
            sqlparams[0].Value = System.Convert.ToInt64(contactID);

            sqlparams[1] = new SqlParameter("@fk_media_id", SqlDbType.Int);
            sqlparams[1].Value = System.Convert.ToInt64(mediaID);

            int result = DB.Execute("NL_DeleteMedia", sqlparams);

        }

        /// <summary>
        /// Gets Employees
        /// </summary>
        /// <param name="ePersonID">personID</param>
        /// <param name="eSurname">Employee's Surname</param>
        /// <param name="eFirstname">Employee's First Name</param>
        /// <param name="eEmail">Employee's Email</param>
        /// <param name="eParentID">Company's ID</param>
        /// <returns>the Employee's Dataset</returns>
        public DataSet EditSearchEmployee(string ePersonID, string eSurname, string eFirstname, string eEmail, string eParentID)
        {
            string subWhere = "";
            DataSet dsEditResult = new DataSet();
            // With an id only that contact is returned. Otherwise the result is contacts below
            // status 10 that are not children of eParentID, or have no parent at all, narrowed by
            // name and email prefixes. Because of the LEFT JOIN, a contact with several parents
            // can appear once per relation row.
            if (ePersonID != "")
            {
                subWhere = " WHERE  (contact_id = " + ePersonID + " )";
            }
            else
            {
                subWhere = " WHERE  (contact_id > 0 ) AND ((NOT (NL_RELATION.parent_contact_id = " + eParentID + ")) OR (NL_RELATION.parent_contact_id IS NULL)) AND fk_contactstatus_id < 10";
                if (eFirstname != "")
                {
                    subWhere += " AND firstname like '" + (eFirstname ?? string.Empty).Replace("'", "''") + "%' ";
                }
                if (eSurname != "")
                {
                    subWhere += " AND surname like '" + (eSurname ?? string.Empty).Replace("'", "''") + "%' ";
                }
                if (eEmail != "")
                {
                    subWhere += " AND email like '" + (eEmail ?? string.Empty).Replace("'", "''") + "%' ";
                }
            }
            SQLString = "SELECT NL_CONTACT.* FROM NL_CONTACT LEFT OUTER JOIN NL_RELATION ON NL_CONTACT.contact_id = NL_RELATION.child_contact_id" + subWhere;
            DB.FillDataset(SQLString, ref dsEditResult);
            return dsEditResult;
        }

        /// <summary>
        /// Creates a new relation between contacts
        /// </summary>
        /// <param name="childID">child's contact ID</param>
        /// <param name="parentID">parent's contact ID</param>
        public void CreateRelation(string childID, string parentID)
        {
            // Inserts one NL_RELATION row through NL_InsertRelation; both ids must be numeric.
            fillEditParams(childID, parentID);
        }

        #region Edit Params

        private void fillEditParams(string childContactID, string parentContactID)
        {
            SqlParameter[] sqlparams = new SqlParameter[2];

            sqlparams[0] = new SqlParameter("@parent_contact_id", SqlDbType.Int);
            sqlparams[0].Value = System.Convert.ToInt64(parentContactID);

            sqlparams[1] = new SqlParameter("@child_contact_id", SqlDbType.Int);
            sqlparams[1].Value = System.Convert.ToInt64(childContactID);

            int result = DB.Execute("NL_InsertRelation", sqlparams);

        }

        /// <summary>
        /// Removes relation between two contacts'
        /// </summary>
        /// <param name="childID">child's contact ID</param>
        /// <param name="parentID">parent's contact ID</param>
        public void DeleteRelation(string childID, string parentID)
        {
            // Removes the relation through NL_DeleteRelation, with the same numeric requirement.
            fillRemoveParams(childID, parentID);
        }

        private void fillRemoveParams(string childContactID, string parentContactID)
        {
            SqlParameter[] sqlparams = new SqlParameter[2];

            sqlparams[0] = new SqlParameter("@parent_contact_id", SqlDbType.Int);
            sqlparams[0].Value = System.Convert.ToInt64(parentContactID);

            sqlparams[1] = new SqlParameter("@child_contact_id", SqlDbType.Int);
            sqlparams[1].Value = System.Convert.ToInt64(childContactID);

            int result = DB.Execute("NL_DeleteRelation", sqlparams);

        }

        /// <summary>
        /// Writes the user log while he is logging in
        /// </summary>
        /// <param name="ContactID">contactID</param>
        /// <param name="LanguageID">languageID</param>
        /// <param name="IP">IP</param>
        /// <param name="Browser">Browser</param>
        /// <param name="Version">Version</param>
        /// <param name="OS">OS</param>
        /// <param name="Passed">Passed?</param>
        /// <param name="Email">E-Mail</param>
        /// <param name="PW">PW</param>
        /// <param name="UserAgent">UserAgent</param>
        public void setWebLog(int ContactID, int LanguageID, String IP,
           String Browser, String Version, String OS,
           Boolean Passed, String Email, String PW, String UserAgent)
        {
            // Forwards unchanged to saveWebLog.
            saveWebLog(ContactID, LanguageID, IP,
            Browser, Version, OS,
            Passed, Email, PW, UserAgent);
        }

        private void saveWebLog(int contact_id,
          int language_id,
          String ip,
          String browser,
          String version,
          String os,
          Boolean passed,
          String email,
          String pw,
          String userAgent)
        {

            SqlParameter[] sqlparams = new SqlParameter[10];

            sqlparams[0] = new SqlParameter("@contact_id", SqlDbType.Int);
            sqlparams[0].Value = contact_id;

            sqlparams[1] = new SqlParameter("@language_id", SqlDbType.Int);
            sqlparams[1].Value = language_id;

            sqlparams[2] = new SqlParameter("@ip", SqlDbType.VarChar, 50);
            sqlparams[2].Value = ip;

            sqlparams[3] = new SqlParameter("@browser", SqlDbType.VarChar, 50);
            sqlparams[3].Value = browser;

            sqlparams[4] = new SqlParameter("@version", SqlDbType.VarChar, 50);
            sqlparams[4].Value = version;

            sqlparams[5] = new SqlParameter("@os", SqlDbType.VarChar, 50);
            sqlparams[5].Value = os;

            sqlparams[6] = new SqlParameter("@passed", SqlDbType.Bit);
            sqlparams[6].Value = passed;

            sqlparams[7] = new SqlParameter("@email", SqlDbType.VarChar, 50);
            sqlparams[7].Value = email;

            sqlparams[8] = new SqlParameter("@pw", SqlDbType.VarChar, 50);
            // A non-empty password is logged as "****"; null or "" is passed through, so the log
            // shows whether a password was entered but not its text.
            sqlparams[8].Value = string.IsNullOrEmpty(pw) ? pw : "****";

            sqlparams[9] = new SqlParameter("@userAgent", SqlDbType.VarChar, 50);
            sqlparams[9].Value = userAgent;

            int result = DB.Execute("NL_InsertWebLog", sqlparams);
        }

        /// <summary>
        /// Returns an Object of the Customer's Activities
        /// </summary>
        public Activities Activities
        {
            get
            {
                // Built on every access; both ContactID and LanguageID must be numeric or
                // Convert.ToInt32 throws.
                return new Activities(System.Convert.ToInt32(ContactID), System.Convert.ToInt32(this.LanguageID));
            }
        }
        #endregion

        /// <summary>
        /// Returns the DataSet of the Offert_List for the Contact with LanguageID
        /// </summary>
        /// <returns>DataSet mit Produkten</returns>
        public DataSet OffertList
        {
            get
            {
                // Reloaded on every read, so repeated access queries the database each time and
                // returns the freshly filled set.
                this.loadOffertList();
                return mOffertList;
            }
        }

        private void loadOffertList()
        {
            // Contact and language ids are joined into the procedure call text, unquoted.
            DB.FillDataset("CR_OffertList " + this.ContactID + "," + this.LanguageID, ref mOffertList);
        }

        /// <summary>
        /// Adds category of a product to the contacts list
        /// </summary>
        /// <param name="category_id">kategories of the products</param>
        public void AddShopCategory(int category_id)
        {
            SqlParameter[] sqlparams = new SqlParameter[2];

            sqlparams[0] = new SqlParameter("@contactid", SqlDbType.Int);
            // The string id goes into an Int parameter and is converted when the command runs; an
            // empty ContactID fails there.
            sqlparams[0].Value = ContactID;

            sqlparams[1] = new SqlParameter("@categoryid", SqlDbType.Int);
            sqlparams[1].Value = category_id;

            DB.Execute("WEB_AddContactCategory", sqlparams);
        }

        /// <summary>
        /// Removes product categories from contacts list
        /// </summary>
        /// <param name="category_id">products' categories</param>
        public void RemoveShopCategory(int category_id)
        {
            // Deletes the link between this contact and one shop category; no match simply affects
            // no rows.
            string sqlcmd = "delete from WEB_Contact_ProductCategory where fk_contact_id=@contactid and fk_shopcategory_id=@categoryid";

            SqlParameter[] sqlparams = new SqlParameter[2];

            sqlparams[0] = new SqlParameter("@contactid", SqlDbType.Int);
            sqlparams[0].Value = ContactID;

            sqlparams[1] = new SqlParameter("@categoryid", SqlDbType.Int);
            sqlparams[1].Value = category_id;

            DB.ExecuteNonQuery(sqlcmd, sqlparams);
        }

        /// <summary>
        /// Retrieves a list of the last bought product categories
        /// </summary>
        /// <param name="parentCategoryId">shop-categoryID</param>
        /// <param name="languageid">languageID</param>
        /// <returns>Generic list of the order-categories</returns>
        public Renmenex.Shop.Categories GetShopCategories(int parentCategoryId, int languageid)
        {
            // Returns this contact's chosen shop categories, in the given language, that lie one
            // to four levels below parentCategoryId. The self-joins walk up from a category's
            // parent to its great-great-grandparent, and any of them equal to @parentid counts.
            Renmenex.Shop.Categories categories = new Renmenex.Shop.Categories();

            string sqlcmd = @" SELECT SHOP_CATEGORY.category_id, SHOP_CATEGORY.language_id, SHOP_CATEGORY.name, SHOP_CATEGORY.text
                            FROM          SHOP_CATEGORY INNER JOIN
                            SHOP_CATEGORYRELATION ON SHOP_CATEGORY.category_id = SHOP_CATEGORYRELATION.childcategory_id LEFT OUTER JOIN
                            SHOP_CATEGORYRELATION AS SHOP_CATEGORYRELATION_2 RIGHT OUTER JOIN
                            SHOP_CATEGORYRELATION AS SHOP_CATEGORYRELATION_1 ON 
                            SHOP_CATEGORYRELATION_2.childcategory_id = SHOP_CATEGORYRELATION_1.category_id ON 
                            SHOP_CATEGORYRELATION.category_id = SHOP_CATEGORYRELATION_1.childcategory_id LEFT OUTER JOIN
                            SHOP_CATEGORYRELATION AS SHOP_CATEGORYRELATION_3 ON 
                            SHOP_CATEGORYRELATION_2.category_id = SHOP_CATEGORYRELATION_3.childcategory_id
                            WHERE SHOP_CATEGORY.language_id=@language_id AND (((SHOP_CATEGORYRELATION.category_id = @parentid) OR
                            (SHOP_CATEGORYRELATION_1.category_id = @parentid) OR
                            (SHOP_CATEGORYRELATION_2.category_id = @parentid) OR
                            (SHOP_CATEGORYRELATION_3.category_id = @parentid)) and 
                            SHOP_CATEGORYRELATION.childcategory_id in (select fk_shopcategory_id from web_contact_Productcategory where fk_contact_id=@contactid))";

            SqlParameter[] sqlparams = new SqlParameter[3];

            sqlparams[0] = new SqlParameter("@contactid", SqlDbType.Int);
            sqlparams[0].Value = ContactID;

            sqlparams[1] = new SqlParameter("@language_id", SqlDbType.Int);
            sqlparams[1].Value = languageid;

            sqlparams[2] = new SqlParameter("@parentid", SqlDbType.Int);
            sqlparams[2].Value = parentCategoryId;

            // The reader is closed in finally, and the using block disposes it as well, even if
            // reading a row throws.
            using (SqlDataReader reader = DB.ExecuteReader(sqlcmd, sqlparams))
            {
                try
                {
                    while (reader.Read())
                    {
                        Renmenex.Shop.Category category = new Renmenex.Shop.Category();
                        category.ID = DBTools.ToInt32(reader["category_id"]);
                        category.LanguageID = DBTools.ToInt32(reader["language_id"]);
                        category.Name = DBTools.ToString(reader["name"]);
                        category.Text = DBTools.ToString(reader["text"]);
                        categories.Add(category);
                    }
                }
                finally
                {
                    reader.Close();
                }
            }
            return categories;
        }

        #region ChangeCategory & Change without Activity

        /// <summary>
        /// Loads the stored contact again and compares the fields one by one, returning false at
        /// the first difference. The Code comparison queries the database on both sides. IP, the
        /// status date and the nullable flags are not compared, so changes to those alone count as
        /// "equal" and produce no history entry.
        /// </summary>
        public bool EqualsWithCurrent()
        {
            Contact currentContactToCompare = new Contact(this.ContactID);

            if (this.TitleID != currentContactToCompare.TitleID)
            {
                return false;
            }
            else if (this.FirstName != currentContactToCompare.FirstName)
            {
                return false;
            }
            else if (this.SurName != currentContactToCompare.SurName)
            {
                return false;
            }
            else if (this.SalutationID != currentContactToCompare.SalutationID)
            {
                return false;
            }
            else if (this.SalutationLongID != currentContactToCompare.SalutationLongID)
            {
                return false;
            }
            else if (this.Address1 != currentContactToCompare.Address1)
            {
                return false;
            }
            else if (this.Address2 != currentContactToCompare.Address2)
            {
                return false;
            }
            else if (this.PostBox != currentContactToCompare.PostBox)
            {
                return false;
            }
            else if (this.PostalCode != currentContactToCompare.PostalCode)
            {
                return false;
            }
            else if (this.City != currentContactToCompare.City)
            {
                return false;
            }
            else if (this.Region != currentContactToCompare.Region)
            {
                return false;
            }
            else if (this.CountryCode != currentContactToCompare.CountryCode)
            {
                return false;
            }
            else if (this.Email != currentContactToCompare.Email)
            {
                return false;
            }
            else if (this.DateOfBirth != currentContactToCompare.DateOfBirth)
            {
                return false;
            }
            else if (this.SexID != currentContactToCompare.SexID)
            {
                return false;
            }
            else if (this.MaritalStatusID != currentContactToCompare.MaritalStatusID)
            {
                return false;
            }
            else if (this.LanguageID != currentContactToCompare.LanguageID)
            {
                return false;
            }
            else if (this.Password != currentContactToCompare.Password)
            {
                return false;
            }
            else if (this.Phone != currentContactToCompare.Phone)
            {
                return false;
            }
            else if (this.PhoneCompany != currentContactToCompare.PhoneCompany)
            {
                return false;
            }
            else if (this.Fax != currentContactToCompare.Fax)
            {
                return false;
            }
            else if (this.Mobile != currentContactToCompare.Mobile)
            {
                return false;
            }
            else if (this.Web != currentContactToCompare.Web)
            {
                return false;
            }
            else if (this.Company != currentContactToCompare.Company)
            {
                return false;
            }
            else if (this.CompanyFormation != currentContactToCompare.CompanyFormation)
            {
                return false;
            }
            else if (this.PositionID != currentContactToCompare.PositionID)
            {
                return false;
            }
            else if (this.JobID != currentContactToCompare.JobID)
            {
                return false;
            }
            else if (this.BranchID != currentContactToCompare.BranchID)
            {
                return false;
            }
            else if (this.DepartementID != currentContactToCompare.DepartementID)
            {
                return false;
            }
            else if (this.EmployeeID != currentContactToCompare.EmployeeID)
            {
                return false;
            }
            else if (this.ContactStatus != currentContactToCompare.ContactStatus)
            {
                return false;
            }
            else if (this.MailFormatID != currentContactToCompare.MailFormatID)
            {
                return false;
            }
            else if (this.LastUserID != currentContactToCompare.LastUserID)
            {
                return false;
            }
            else if (this.BounceCounter != currentContactToCompare.BounceCounter)
            {
                return false;
            }
            else if (this.Comment != currentContactToCompare.Comment)
            {
                return false;
            }
            else if (this.Source != currentContactToCompare.Source)
            {
                return false;
            }
            else if (this.ContactTypeID != currentContactToCompare.ContactTypeID)
            {
                return false;
            }
            else if (this.TestRecipient != currentContactToCompare.TestRecipient)
            {
                return false;
            }
            else if (this.Middlename != currentContactToCompare.Middlename)
            {
                return false;
            }
            else if (this.JobPosition != currentContactToCompare.JobPosition)
            {
                return false;
            }
            else if (this.Job != currentContactToCompare.Job)
            {
                return false;
            }
            else if (this.Branch != currentContactToCompare.Branch)
            {
                return false;
            }
            else if (this.Departement != currentContactToCompare.Departement)
            {
                return false;
            }
            else if (this.Employee != currentContactToCompare.Employee)
            {
                return false;
            }
            else if (this.Phone3 != currentContactToCompare.Phone3)
            {
                return false;
            }
            else if (this.Phone4 != currentContactToCompare.Phone4)
            {
                return false;
            }
            else if (this.Phone5 != currentContactToCompare.Phone5)
            {
                return false;
            }
            else if (this.Email2 != currentContactToCompare.Email2)
            {
                return false;
            }
            else if (this.Web2 != currentContactToCompare.Web2)
            {
                return false;
            }
            else if (this.Supplement1 != currentContactToCompare.Supplement1)
            {
                return false;
            }
            else if (this.Supplement2 != currentContactToCompare.Supplement2)
            {
                return false;
            }
            else if (this.Supplement3 != currentContactToCompare.Supplement3)
            {
                return false;
            }
            else if (this.Supplement4 != currentContactToCompare.Supplement4)
            {
                return false;
            }
            else if (this.Supplement5 != currentContactToCompare.Supplement5)
            {
                return false;
            }
            else if (this.Supplement1ID != currentContactToCompare.Supplement1ID)
            {
                return false;
            }
            else if (this.Supplement2ID != currentContactToCompare.Supplement2ID)
            {
                return false;
            }
            else if (this.Supplement3ID != currentContactToCompare.Supplement3ID)
            {
                return false;
            }
            else if (this.Supplement4ID != currentContactToCompare.Supplement4ID)
            {
                return false;
            }
            else if (this.RegionID != currentContactToCompare.RegionID)
            {
                return false;
            }
            else if (this.District != currentContactToCompare.District)
            {
                return false;
            }
            else if (this.DistrictID != currentContactToCompare.DistrictID)
            {
                return false;
            }
            else if (this.Username != currentContactToCompare.Username)
            {
                return false;
            }
            else if (this.Partner != currentContactToCompare.Partner)
            {
                return false;
            }
            else if (this.Code != currentContactToCompare.Code)
            {
                return false;
            }
            else if (this.InvestorTypeID != currentContactToCompare.InvestorTypeID)
            {
                return false;
            }
            else if (this.InvestorType != currentContactToCompare.InvestorType)
            {
                return false;
            }

            return true;
        }

        public void ChangeCategory()
        {
            // Logs the stored version as a Category change; it is not a change request.
            this.ChangeCategory(false);
        }

        public void ChangeCategory(bool IsOnlyChangeRequest)
        {
            // Records a category change in history; with IsOnlyChangeRequest the entry holds this
            // object's values and is flagged as a request.
            SaveCurrentVersionToHistory(ModificationType.Category, IsOnlyChangeRequest);
        }

        private void ChangeAddressInformation()
        {
            // Called by Update before it writes, so the entry keeps the pre-update row.
            this.ChangeAddressInformation(false);
        }

        private void ChangeAddressInformation(bool IsOnlyChangeRequest)
        {
            // Records an Address change through the same history method.
            SaveCurrentVersionToHistory(ModificationType.Address, IsOnlyChangeRequest);
        }

        private void SaveCurrentVersionToHistory(ModificationType modificationType)
        {
            // Fills in isChangeRequest as false.
            SaveCurrentVersionToHistory(modificationType, false);
        }

        private void SaveCurrentVersionToHistory(ModificationType modificationType, bool isChangeRequest)
        {
            // Fills in useCurrentContact as false.
            SaveCurrentVersionToHistory(modificationType, isChangeRequest, false);
        }

        private void SaveCurrentVersionToHistory(ModificationType modificationType, bool isChangeRequest, bool useCurrentContact)
        {
            // Fills in changeType as false.
            SaveCurrentVersionToHistory(modificationType, isChangeRequest, useCurrentContact, false);
        }

        /// <summary>
        /// A new history row is written when the session version belongs to another contact, has
        /// the same type, or is Both or NewContactRequest; otherwise the newest row is relabeled
        /// Both. Example: after an Address change on 42, a Category change on 42 relabels that row,
        /// and the next Address change adds a new row. Without a session, a fresh
        /// ModificationVersion is used on each call.
        /// </summary>
        private void SaveCurrentVersionToHistory(ModificationType modificationType, bool isChangeRequest, bool useCurrentContact, bool changeType)
        {
            System.Web.SessionState.HttpSessionState session = null;

            if (System.Web.HttpContext.Current != null && System.Web.HttpContext.Current.Session != null)
                session = System.Web.HttpContext.Current.Session;

            ModificationVersion version = new ModificationVersion();

            if (session != null && session["Version"] != null)
                version = (ModificationVersion)session["Version"];

            if ((version.ContactId != this.ContactID) ||
                (version.Type == modificationType) ||
                (version.Type == ModificationType.Both) ||
                (version.Type == ModificationType.NewContactRequest))
            {
                Contact contactToSaveToHistory;

                // Requests and approvals record this object's values; ordinary changes record a
                // fresh load, meaning the row before the pending update.
                if (isChangeRequest || useCurrentContact)
                {
                    contactToSaveToHistory = this;
                }
                else
                {
                    contactToSaveToHistory = new Contact(this.ContactID);
                }

                List<SqlParameter> sqlparams = fillHistoryParams(contactToSaveToHistory);

                sqlparams.Add(new SqlParameter("@fk_contact_id", SqlDbType.Int) { Value = System.Convert.ToInt32(contactToSaveToHistory.ContactID) });

                sqlparams.Add(new SqlParameter("@modification_type", SqlDbType.NVarChar) { Value = modificationType.ToString() });

                sqlparams.Add(new SqlParameter("@IsChangeRequest", SqlDbType.Bit) { Value = isChangeRequest });
                
                sqlparams.Add(new SqlParameter("@change_type", SqlDbType.Bit) { Value = changeType });

                // The change is credited to the current identity, or to the contact itself when
                // that identity is 0; int.Parse throws for an empty ContactID.
                sqlparams.Add(new SqlParameter("@change_contact_id", SqlDbType.Int) { Value = (Renmenex.ContentUpdate.Identity.ContactId == 0 ? int.Parse(this.ContactID) : Renmenex.ContentUpdate.Identity.ContactId) });

                try
                {
                    // The procedure returns the version number, which is kept in the session
                    // version for the next call.
                    object sqlResult = DB.ExecuteScalarSP("udsp_NL_InsertContactHistory", sqlparams.ToArray());

                    if (sqlResult != null)
                    {
                        version.Version = sqlResult.ToString();
                    }
                }
                catch
                {
                    // fail safe
                }

                version.Type = modificationType;


            }
            else
            {
                // Finds the highest version of the contact (0 when there is none), relabels that
                // row Both with the current changer and returns the version number.
                string latestVersionSql = @"
                            DECLARE @version AS INT
                            SET @version = (
                                    SELECT ISNULL(MAX([version]), 0)
                                    FROM   _CUB_log_NL_CONTACT
                                    WHERE  fk_contact_id = @fk_contact_id
                                )
	    
                            UPDATE _CUB_log_NL_CONTACT
                            SET    modification_type = @modification_type, change_contact_id = @change_contact_id
                            WHERE  fk_contact_id = @fk_contact_id
                                   AND version = @version

                            SELECT @version AS OutputVersion ";

                SqlParameter[] sqlparams = { new SqlParameter("@fk_contact_id", SqlDbType.Int) { Value = System.Convert.ToInt32(this.ContactID) }, 
                                             new SqlParameter("@modification_type", SqlDbType.NVarChar) { Value = ModificationType.Both.ToString() },
                                             new SqlParameter("@change_contact_id", SqlDbType.Int) { Value = (Renmenex.ContentUpdate.Identity.ContactId == 0 ? int.Parse(this.ContactID) : Renmenex.ContentUpdate.Identity.ContactId) }};

                object sqlResult = DB.ExecuteScalar(latestVersionSql, sqlparams);

                if (sqlResult != null)
                {
                    version.Version = sqlResult.ToString();
                }

                version.Type = ModificationType.Both;

            }

            // Ties the session version to this contact so the next call can recognize a repeated
            // change.
            version.ContactId = this.ContactID;

            // The session entry is replaced only when one already exists; this method never
            // creates it.
            if (session != null && session["Version"] != null)
                System.Web.HttpContext.Current.Session["Version"] = version;
        }

        private static void UpdateContactRequestInHistoryAsRejected(int historyEntryID)
        {
            // Rejection moves the entry to -1 and marks it RejectedNewContact.
            UpdateContactRequestInHistory(ModificationType.RejectedNewContact, historyEntryID, RejectedContactRequestIDToUse);
        }

        private void UpdateNewContactRequestInHistoryAsAccepted(int historyEntryID)
        {
            // Relinks the entry to the new contact id and marks it AcceptedNewContact.
            UpdateContactRequestInHistory(ModificationType.AcceptedNewContact, historyEntryID, System.Int32.Parse(this.ContactID));
        }

        private void UpdateNewContactRequestInHistoryAsAcceptedWithChanges(int historyEntryID)
        {
            // Same as the accepted case, but with the manual-changes type.
            UpdateContactRequestInHistory(ModificationType.AcceptedNewContactWithManualChanges, historyEntryID, System.Int32.Parse(this.ContactID));
        }

        private static void UpdateMutatedContactRequestInHistoryAsRejected(int historyEntryID)
        {
            // Marks a mutation entry as RejectedMutatedContactRequest and moves it to -1.
            UpdateContactRequestInHistory(ModificationType.RejectedMutatedContactRequest, historyEntryID, RejectedContactRequestIDToUse);
        }

        private void UpdateMutatedContactRequestInHistoryAsAccepted(int historyEntryID)
        {
            // Relinks a mutation entry to this contact and marks it approved.
            UpdateContactRequestInHistory(ModificationType.ApprovedMutatedContactRequest, historyEntryID, System.Int32.Parse(this.ContactID));
        }

        private void UpdateMutatedContactRequestInHistoryAsAcceptedWithChanges(int historyEntryID)
        {
            // Same as the approved case, but with the manual-changes type.
            UpdateContactRequestInHistory(ModificationType.ApprovedMutatedContactRequestWithManualChanges, historyEntryID, System.Int32.Parse(this.ContactID));
        }


        /// <summary>
        /// Rewrites one history entry's fk_contact_id, modified date, type and changer; the entry
        /// id is formatted into the SQL as an integer. A missing entry is not reported.
        /// </summary>
        private static void UpdateContactRequestInHistory(ModificationType modificationType, int historyEntryID, int contactID)
        {
            List<SqlParameter> sqlParams = new List<SqlParameter>()
                                       {new SqlParameter("@fk_contact_id", SqlDbType.Int) { Value = contactID }, 
                                        new SqlParameter("@modification_type", SqlDbType.NVarChar) { Value = modificationType.ToString() },
                                        new SqlParameter("@modified_date", SqlDbType.DateTime) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(DateTime.Now) },
                                        new SqlParameter("@change_contact_id", SqlDbType.Int) { Value = Renmenex.ContentUpdate.Identity.ContactId }}; 


            string sqlData = string.Format(@"
            UPDATE    _CUB_log_NL_CONTACT
            SET       fk_contact_id = @fk_contact_id,
                      modified_date = @modified_date, modification_type =@modification_type, change_contact_id = @change_contact_id
            WHERE     _CUB_log_NL_CONTACT._CUB_log_NL_CONTACT_id = {0} ", historyEntryID);


            DB.ExecuteNonQuery(sqlData, sqlParams.ToArray());
        }

        /// <summary>
        /// Builds the history insert parameters from the given contact with the same defaults as
        /// fillParams, but without the keep-stored rule. Email and Code are read through their
        /// properties, so the code re-read from the database is recorded; for ContactID -5 that
        /// query finds no row and gives "". No FamiliarSalutation or TrackingConfirmation
        /// parameters are sent.
        /// </summary>
        private List<SqlParameter> fillHistoryParams(Contact contact)
        {
            List<SqlParameter> sqlparams = new List<SqlParameter>(72);
            int outInt = 0;

            // @fk_title_id
            sqlparams.Add(new SqlParameter("@fk_title_id", SqlDbType.Int) { Value = ((object)contact.TitleID != null && int.TryParse(contact.TitleID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.TitleID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @firstname
            sqlparams.Add(new SqlParameter("@firstname", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.FirstName ?? string.Empty) });

            // @surname
            sqlparams.Add(new SqlParameter("@surname", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.SurName ?? string.Empty) });

            // @fk_salutation_id
            sqlparams.Add(new SqlParameter("@fk_salutation_id", SqlDbType.Int) { Value = ((object)contact.SalutationID != null && int.TryParse(contact.SalutationID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.SalutationID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @address_1
            sqlparams.Add(new SqlParameter("@address_1", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Address1 ?? string.Empty) });

            // @address_2
            sqlparams.Add(new SqlParameter("@address_2", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Address2 ?? string.Empty) });

            // @postbox
            sqlparams.Add(new SqlParameter("@postbox", SqlDbType.NVarChar, 20) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.PostBox ?? string.Empty) });

            // @postalcode
            sqlparams.Add(new SqlParameter("@postalcode", SqlDbType.NVarChar, 20) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.PostalCode ?? string.Empty) });

            // @city
            sqlparams.Add(new SqlParameter("@city", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.City ?? string.Empty) });

            // @region
            sqlparams.Add(new SqlParameter("@region", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Region ?? string.Empty) });

            // @countrycode
            sqlparams.Add(new SqlParameter("@countrycode", SqlDbType.Int) { Value = ((object)contact.CountryCode != null && int.TryParse(contact.CountryCode, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.CountryCode)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @email
            sqlparams.Add(new SqlParameter("@email", SqlDbType.NVarChar, 128) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Email ?? string.Empty) });

            // @date_of_birth
            sqlparams.Add(new SqlParameter("@date_of_birth", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.DateOfBirth ?? string.Empty) });

            // @fk_sex_id
            sqlparams.Add(new SqlParameter("@fk_sex_id", SqlDbType.Int) { Value = ((object)contact.SexID != null && int.TryParse(contact.SexID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.SexID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_maritalstatus_id
            sqlparams.Add(new SqlParameter("@fk_maritalstatus_id", SqlDbType.Int) { Value = ((object)contact.MaritalStatusID != null && int.TryParse(contact.MaritalStatusID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.MaritalStatusID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_language_id
            sqlparams.Add(new SqlParameter("@fk_language_id", SqlDbType.Int) { Value = ((object)contact.LanguageID != null && int.TryParse(contact.LanguageID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.LanguageID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @password
            sqlparams.Add(new SqlParameter("@password", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Password ?? string.Empty) });

            // @phone
            sqlparams.Add(new SqlParameter("@phone", SqlDbType.NVarChar, 25) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Phone ?? string.Empty) });

            // @phone_company
            sqlparams.Add(new SqlParameter("@phone_company", SqlDbType.NVarChar, 25) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.PhoneCompany ?? string.Empty) });

            // @fax
            sqlparams.Add(new SqlParameter("@fax", SqlDbType.NVarChar, 25) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Fax ?? string.Empty) });

            // @mobile
            sqlparams.Add(new SqlParameter("@mobile", SqlDbType.NVarChar, 25) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Mobile ?? string.Empty) });

            // @web
            sqlparams.Add(new SqlParameter("@web", SqlDbType.NVarChar, 100) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Web ?? string.Empty) });

            // @company
            sqlparams.Add(new SqlParameter("@company", SqlDbType.NVarChar, 50) { Value = (contact.Company ?? string.Empty) });

            // @company_formation
            sqlparams.Add(new SqlParameter("@company_formation", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.CompanyFormation ?? string.Empty) });

            // @fk_position_id
            sqlparams.Add(new SqlParameter("@fk_position_id", SqlDbType.Int) { Value = ((object)contact.PositionID != null && int.TryParse(contact.PositionID, out outInt)) ? Convert.ToInt32(contact.PositionID) : 0 });

            // @fk_job_id
            sqlparams.Add(new SqlParameter("@fk_job_id", SqlDbType.Int) { Value = ((object)contact.JobID != null && int.TryParse(contact.JobID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.JobID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_branch_id
            sqlparams.Add(new SqlParameter("@fk_branch_id", SqlDbType.Int) { Value = ((object)contact.BranchID != null && int.TryParse(contact.BranchID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.BranchID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_departement_id
            sqlparams.Add(new SqlParameter("@fk_departement_id", SqlDbType.Int) { Value = ((object)contact.DepartementID != null && int.TryParse(contact.DepartementID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.DepartementID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_employee_id
            sqlparams.Add(new SqlParameter("@fk_employee_id", SqlDbType.Int) { Value = ((object)contact.EmployeeID != null && int.TryParse(contact.EmployeeID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.EmployeeID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_contactstatus_id
            sqlparams.Add(new SqlParameter("@fk_contactstatus_id", SqlDbType.Int) { Value = ((object)contact.ContactStatus != null && int.TryParse(contact.ContactStatus, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.ContactStatus)) : Renmenex.Utility.CUDBUtility.__EncodeValue(2) });

            // @fk_mailformat_id
            sqlparams.Add(new SqlParameter("@fk_mailformat_id", SqlDbType.Int) { Value = ((object)contact.MailFormatID != null && int.TryParse(contact.MailFormatID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.MailFormatID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(1) });

            // @fk_last_user_id
            sqlparams.Add(new SqlParameter("@fk_last_user_id", SqlDbType.Int) { Value = ((object)contact.LastUserID != null && int.TryParse(contact.LastUserID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.LastUserID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @bounce_counter
            sqlparams.Add(new SqlParameter("@bounce_counter", SqlDbType.Int) { Value = 0 });

            // @comment
            sqlparams.Add(new SqlParameter("@comment", SqlDbType.NVarChar, 1500) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Comment ?? string.Empty) });

            // @source
            sqlparams.Add(new SqlParameter("@source", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Source ?? string.Empty) });

            // @fk_contacttype_id
            sqlparams.Add(new SqlParameter("@fk_contacttype_id", SqlDbType.Int) { Value = ((object)contact.ContactTypeID != null && int.TryParse(contact.ContactTypeID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.ContactTypeID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(1) });

            // @test_recipient
            sqlparams.Add(new SqlParameter("@test_recipient", SqlDbType.Bit) { Value = contact.TestRecipient });

            // @code
            sqlparams.Add(new SqlParameter("@code", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Code ?? string.Empty) });

            // @middlename
            sqlparams.Add(new SqlParameter("@middlename", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Middlename ?? string.Empty) });

            // @job_position
            sqlparams.Add(new SqlParameter("@job_position", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.JobPosition ?? string.Empty) });

            // @job
            sqlparams.Add(new SqlParameter("@job", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Job ?? string.Empty) });

            // @branch
            sqlparams.Add(new SqlParameter("@branch", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Branch ?? string.Empty) });

            // @departement
            sqlparams.Add(new SqlParameter("@departement", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Departement ?? string.Empty) });

            // @employee
            sqlparams.Add(new SqlParameter("@employee", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Employee ?? string.Empty) });

            // @phone3
            sqlparams.Add(new SqlParameter("@phone3", SqlDbType.NVarChar, 25) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Phone3 ?? string.Empty) });

            // @phone4
            sqlparams.Add(new SqlParameter("@phone4", SqlDbType.NVarChar, 25) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Phone4 ?? string.Empty) });

            // @phone5
            sqlparams.Add(new SqlParameter("@phone5", SqlDbType.NVarChar, 25) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Phone5 ?? string.Empty) });

            // @email2
            sqlparams.Add(new SqlParameter("@email2", SqlDbType.NVarChar, 128) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Email2 ?? string.Empty) });

            // @web2
            sqlparams.Add(new SqlParameter("@web2", SqlDbType.NVarChar, 100) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Web2 ?? string.Empty) });

            // @supplement1
            sqlparams.Add(new SqlParameter("@supplement1", SqlDbType.NVarChar, 300) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Supplement1 ?? string.Empty) });

            // @supplement2
            sqlparams.Add(new SqlParameter("@supplement2", SqlDbType.NVarChar, 300) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Supplement2 ?? string.Empty) });

            // @supplement3
            sqlparams.Add(new SqlParameter("@supplement3", SqlDbType.NVarChar, 300) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Supplement3 ?? string.Empty) });

            // @supplement4
            sqlparams.Add(new SqlParameter("@supplement4", SqlDbType.NVarChar, 300) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Supplement4 ?? string.Empty) });

            // @supplement5
            sqlparams.Add(new SqlParameter("@supplement5", SqlDbType.NVarChar, 300) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Supplement5 ?? string.Empty) });

            // @fk_supplement1_id
            sqlparams.Add(new SqlParameter("@fk_supplement1_id", SqlDbType.Int) { Value = ((object)contact.Supplement1ID != null && int.TryParse(contact.Supplement1ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.Supplement1ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_supplement2_id
            sqlparams.Add(new SqlParameter("@fk_supplement2_id", SqlDbType.Int) { Value = ((object)contact.Supplement2ID != null && int.TryParse(contact.Supplement2ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.Supplement2ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_supplement3_id
            sqlparams.Add(new SqlParameter("@fk_supplement3_id", SqlDbType.Int) { Value = ((object)contact.Supplement3ID != null && int.TryParse(contact.Supplement3ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.Supplement3ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_supplement4_id
            sqlparams.Add(new SqlParameter("@fk_supplement4_id", SqlDbType.Int) { Value = ((object)contact.Supplement4ID != null && int.TryParse(contact.Supplement4ID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.Supplement4ID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @fk_region_id
            sqlparams.Add(new SqlParameter("@fk_region_id", SqlDbType.Int) { Value = ((object)contact.RegionID != null && int.TryParse(contact.RegionID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.RegionID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @district
            sqlparams.Add(new SqlParameter("@district", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.District ?? string.Empty) });

            // @fk_district_id
            sqlparams.Add(new SqlParameter("@fk_district_id", SqlDbType.Int) { Value = ((object)contact.DistrictID != null && int.TryParse(contact.DistrictID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.DistrictID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @username
            sqlparams.Add(new SqlParameter("@username", SqlDbType.VarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.Username ?? string.Empty) });

            // @partner
            sqlparams.Add(new SqlParameter("@partner", SqlDbType.Bit) { Value = contact.Partner });

            sqlparams.Add(new SqlParameter("@status_change_date", SqlDbType.DateTime) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToDateTime(contact.Status_Change_Date)) });

            sqlparams.Add(new SqlParameter("@IP", SqlDbType.NChar, 30) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.IP ?? string.Empty) });

            sqlparams.Add(new SqlParameter("@fk_salutationLong_id", SqlDbType.Int) { Value = ((object)contact.SalutationLongID != null && int.TryParse(contact.SalutationLongID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.SalutationLongID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @InvestorTypeID
            sqlparams.Add(new SqlParameter("@fk_InvestorType_Id", SqlDbType.Int) { Value = ((object)contact.InvestorTypeID != null && int.TryParse(contact.InvestorTypeID, out outInt)) ? Renmenex.Utility.CUDBUtility.__EncodeValue(Convert.ToInt32(contact.InvestorTypeID)) : Renmenex.Utility.CUDBUtility.__EncodeValue(0) });

            // @InvestorType
            sqlparams.Add(new SqlParameter("@InvestorType", SqlDbType.NVarChar, 50) { Value = Renmenex.Utility.CUDBUtility.__EncodeValue(contact.InvestorType ?? string.Empty) });

            return sqlparams;
        }

        private void CreateHistorySessionForNewContact()
        {
            // Version 1 of an Address change for the new id, so a following Category change on it
            // relabels that entry Both instead of adding a row.
            ModificationVersion version = new ModificationVersion();

            version.Version = "1";
            version.Type = ModificationType.Address;
            version.ContactId = this.ContactID;

            // Like SaveCurrentVersionToHistory, the session is updated only when a Version entry
            // already exists.
            if (System.Web.HttpContext.Current != null && System.Web.HttpContext.Current.Session != null && System.Web.HttpContext.Current.Session["Version"] != null)
                System.Web.HttpContext.Current.Session["Version"] = version;
        }

        public DataSet GetLatestHistoryEntries()
        {
            DataSet dsHistoryEntry = new DataSet();
            // Returns each contact's newest history row; two rows sharing the highest version for
            // one contact both appear.
            string sqlText = @"select _CUB_log_NL_CONTACT.* from
_CUB_log_NL_CONTACT inner join 
(SELECT   distinct  fk_contact_id, max(version) AS [LatestVersion]
FROM         dbo._CUB_log_NL_CONTACT
group by fk_contact_id ) AS LatestContactHist
on _CUB_log_NL_CONTACT.fk_contact_id = LatestContactHist.fk_contact_id
AND _CUB_log_NL_CONTACT.version = LatestContactHist.LatestVersion";

            DB.FillDataset(sqlText, ref dsHistoryEntry);

            return dsHistoryEntry;
        }

        public DataSet GetLatestHistoryEntriesThatUseChangeApproval()
        {
            DataSet dsHistoryEntry = new DataSet();
            // Runs the procedure and returns its result sets.
            string sqlText = "EXEC udsp_GetLatestHistoryEntriesThatUseChangeApproval";

            DB.FillDataset(sqlText, ref dsHistoryEntry);

            return dsHistoryEntry;
        }

        /// <summary>
        /// Wenn man ein existierende Kontakt als Mutation ändert, wird der Kontakt nicht sofort geändert sondern 
        /// eine Mutationsanfrage erstellt.
        /// 
        /// Schritte: 
        /// -this, den Kontakt, neu laden for ein NewMutatedContactRequestIDToUse
        /// -Mutationsanfrage in die Historievertafeln speichern.
        /// </summary>
        /// <param name="idOfContact"></param>
        /// <returns></returns>
        public Nullable<int> CreateContactMutationRequest()
        {
            // Replaces the object's id with -44, so afterwards this instance no longer refers to
            // the contact it was loaded as; the request is stored in history only.
            this.ContactID = NewMutatedContactRequestIDToUse;
            return SaveContactMutationToHistory();
        }

        private Nullable<int> SaveContactMutationToHistory()
        {
            Nullable<int> historyEntryID;
            
            historyEntryID = null;

            // Because ContactID is already -44, the Code property queries contact -44 and records
            // "".
            List<SqlParameter> sqlparams = fillHistoryParams(this);

            sqlparams.Add(new SqlParameter("@fk_contact_id", SqlDbType.Int) { Value = this.ContactID });

            sqlparams.Add(new SqlParameter("@modification_type", SqlDbType.NVarChar) { Value = ModificationType.MutatedContactRequest_WithoutContact.ToString() });

            try
            {
                // Returns the new entry's id when the result is an int or its text parses as one;
                // anything else, or an error, leaves null.
                object sqlResult = DB.ExecuteScalarSP("udsp_NL_InsertContactHistory_Mutation", sqlparams.ToArray());

                if (sqlResult != null)
                {
                    if (sqlResult is int)
                    {
                        historyEntryID = ((int)sqlResult);
                    }

                    int intParse = -1;
                    if (int.TryParse(sqlResult.ToString(), out intParse))
                    {
                        historyEntryID = intParse;
                    }
                }
            }
            catch
            {
            }

            return historyEntryID;
        }

        /// <summary>
        /// Stores this contact's values as a DeleteContactRequest flagged as a change request; the
        /// id of the new entry is returned as text, or null on failure. Unlike
        /// SaveCurrentVersionToHistory, the identity's id is recorded even when it is 0.
        /// </summary>
        public string SaveContactDeletionRequestToHistory()
        {
            string historyEntryID = null;

            List<SqlParameter> sqlparams = fillHistoryParams(this);

            sqlparams.Add(new SqlParameter("@fk_contact_id", SqlDbType.Int) { Value = this.ContactID });

            sqlparams.Add(new SqlParameter("@modification_type", SqlDbType.NVarChar) { Value = ModificationType.DeleteContactRequest.ToString() });

            sqlparams.Add(new SqlParameter("@IsChangeRequest", SqlDbType.Bit) { Value = true });

            sqlparams.Add(new SqlParameter("@change_type", SqlDbType.Bit) { Value = true });

            sqlparams.Add(new SqlParameter("@change_contact_id", SqlDbType.Int) { Value = Renmenex.ContentUpdate.Identity.ContactId });

            try
            {
                object sqlResult = DB.ExecuteScalarSP("udsp_NL_InsertContactHistory", sqlparams.ToArray());

                if (sqlResult != null)
                {
                    historyEntryID = sqlResult.ToString();
                }
            }
            catch
            {
            }

            return historyEntryID;
        }


        /// <summary>
        /// Wenn man an Kontakt ändert und die Änderung für die Freigabe durch einen Autor vorher brauch, wird eine 
        /// sogenannte Änderungsanfrage erstellt.
        /// 
        /// Schritte: 
        /// -this, den Kontakt, neu laden
        /// -Kontakt in die Historievertafeln speichern.
        /// </summary>
        public void CreateNewContactToApprove()
        {
            // isChangeRequest makes the history entry hold this object's values; AddNew has
            // already set ContactID to -5.
            SaveCurrentVersionToHistory(ModificationType.NewContactRequest, true);
        }


        /// <summary>
        /// Bekommt noch nicht bestätigte Änderungsanträge für den Kontakt von der 
        /// Historievertafel.
        /// </summary>
        /// <returns></returns>
        public DataSet GetNewUnapprovedContactsFromHistory()
        {
            DataSet dsChangeRequest = new DataSet();
            
            // Returns every pending new-contact request with an added Selected column that is
            // always 0. A query with no matches still returns an empty table; null is returned
            // only when no table came back.
            string sqlText = string.Format(@"select CONVERT(bit, 0) AS Selected, _CUB_log_NL_CONTACT.* from
        _CUB_log_NL_CONTACT
where   _CUB_log_NL_CONTACT.fk_contact_id = {0} AND
         IsChangeRequest = 1 ", Contact.NewContactRequestIDToUse);

            DB.FillDataset(sqlText, ref dsChangeRequest);
            
            if (dsChangeRequest != null && dsChangeRequest.Tables.Count == 0)
            {
                return null;
            }

            return dsChangeRequest;
        }

        public DataSet GetUnapprovedContactMutationsFromHistory()
        {
            DataSet contactMutationRequest = new DataSet();

            // Same shape for mutation requests filed under -44.
            string contactMutationRequestSql = string.Format(@"select CONVERT(bit, 0) AS Selected, _CUB_log_NL_CONTACT.* from
        _CUB_log_NL_CONTACT
where   _CUB_log_NL_CONTACT.fk_contact_id = {0} AND
         IsChangeRequest = 1 ", Contact.NewMutatedContactRequestIDToUse);

            DB.FillDataset(contactMutationRequestSql, ref contactMutationRequest);

            if (contactMutationRequest != null && contactMutationRequest.Tables.Count == 0)
            {
                return null;
            }

            return contactMutationRequest;
        }

        public DataSet GetUnapprovedContactDeletionsFromHistory()
        {
            DataSet contactDeletionRequest = new DataSet();

            // Lists deletion requests of all contacts, selected by type text rather than by a
            // fixed fk_contact_id.
            string contactDeletionRequestSql = "select CONVERT(bit, 0) AS Selected, _CUB_log_NL_CONTACT.* from" + Environment.NewLine
                                              + "        _CUB_log_NL_CONTACT" + Environment.NewLine
                                              + "where   _CUB_log_NL_CONTACT.IsChangeRequest = 1 AND " + Environment.NewLine
                                              + "		_CUB_log_NL_CONTACT.modification_type = '" + ModificationType.DeleteContactRequest.ToString() + "' ";

            DB.FillDataset(contactDeletionRequestSql, ref contactDeletionRequest);

            if (contactDeletionRequest != null && contactDeletionRequest.Tables.Count == 0)
            {
                return null;
            }

            return contactDeletionRequest;
        }

        /// <summary>
        /// Bekommt noch nicht bestätigte Änderungsanträge für den Kontakt von der 
        /// Historievertafel.
        /// </summary>
        /// <returns></returns>
        public DataSet GetRejectedUnapprovedContactsFromHistory()
        {
            DataSet dsChangeRequest = new DataSet();

            // Lists entries under -5 that are not flagged as change requests.
            string sqlText = string.Format(@"select _CUB_log_NL_CONTACT.* from
        _CUB_log_NL_CONTACT
where   _CUB_log_NL_CONTACT.fk_contact_id = {0} AND
         IsChangeRequest = 0 ", Contact.NewContactRequestIDToUse);

            DB.FillDataset(sqlText, ref dsChangeRequest);

            if (dsChangeRequest != null && dsChangeRequest.Tables.Count == 0)
            {
                return null;
            }

            return dsChangeRequest;
        }


        /// <summary>
        /// MemberwiseClone gives a shallow copy: the string fields form an independent snapshot
        /// because strings are immutable, while reference fields such as mTopics, mOffertList and
        /// UtilityClass are shared with this instance.
        /// </summary>
        private Contact DeepCopy()
        {
            return this.MemberwiseClone() as Contact;
        }

        #endregion

        #region Web-Contact get hash method

        /// <summary>
        /// Get collection of Form Definiton IDs and their corresponding hash values 
        /// by the contact Id.
        /// </summary>
        /// <param name="contactId"></param>
        /// <returns>CI_Hash</returns>
        public DataTable GetHashValueByContactId(string contactId)
        {
            DataTable dtResult = new DataTable();
            SqlDataReader dr;
            // Only entries with Hide = 0 are returned, as pairs of form id and hash; any error
            // returns null instead of an empty table.
            string strQuery = "SELECT [fk_FORM_Base_Form_id] AS FormDefinitionId, [Hash] FROM CONT_Data_ContactPublicAccessHash WHERE Hide = 0 AND [fk_CONT_Data_Contact_id] = @ContactId";
            try
            {
                dr = DB.ExecuteReader(strQuery, new SqlParameter[] { new SqlParameter("@ContactId", contactId) });
                dtResult.Load(dr);
                dr.Close();
            }
            catch (Exception)
            {
                return null;
            }
            return dtResult;
        }

        /// <summary>
        /// Get a Contact ID by the hash value of a Contact.
        /// </summary>
        /// <param name="hashValue"></param>
        /// <returns>Contact ID</returns>
        public int GetContactIdByHash(string hashValue)
        {
            int cId = 0;
            // One non-hidden entry with this hash gives the contact id; no match or any error
            // gives 0.
            string strQuery = "SELECT TOP 1 [fk_CONT_Data_Contact_id] AS ContactId FROM CONT_Data_ContactPublicAccessHash WHERE Hide = 0 AND [HASH] = @Hash";
            try
            {
                object oValue = DB.ExecuteScalar(strQuery, new SqlParameter("@Hash", hashValue));
                if (oValue != null)
                {
                    cId = int.Parse(oValue.ToString());
                }
            }
            catch (Exception)
            {                
                return 0;
            }
            return cId;
        }

        /// <summary>
        /// Find a form id by the hash value
        /// </summary>
        /// <param name="hashValue"></param>
        /// <returns>Form ID</returns>
        public int GetFormIdByHash(string hashValue)
        {
            int formId = 0;
            // Same lookup as GetContactIdByHash, returning the form id, or 0 when nothing matches
            // or an error occurs.
            string strQuery = "SELECT TOP 1 [fk_FORM_Base_Form_id] AS FormId FROM CONT_Data_ContactPublicAccessHash WHERE Hide = 0 AND [HASH] = @Hash";
            try
            {
                object oValue = DB.ExecuteScalar(strQuery, new SqlParameter("@Hash", hashValue));
                if (oValue != null)
                {
                    formId = int.Parse(oValue.ToString());
                }
            }
            catch (Exception)
            {
                return 0;
            }
            return formId;
        }

        #endregion

        /// <summary>
        /// Stored in modification_type as the member name through ToString, not as the number, so
        /// renaming a member changes the stored text and breaks queries such as
        /// GetLatestCategoryHistoryID and DeleteTheDeleteRequest that look for it.
        /// </summary>
        public enum ModificationType : int
        {
            Address = 0,
            Category = 1,
            Both = 2,
            RevertedChangeRequest = 3,
            ApprovedChangeRequest = 4,
            ApprovedChangeRequestWithManualChanges = 5,
            NewContactRequest = 6,
            AcceptedNewContact = 7,
            AcceptedNewContactWithManualChanges = 8,
            RejectedNewContact = 9,
            MutatedContactRequest_WithoutContact = 10,
            DeleteContactRequest = 11,
            DeletedDeleteContactRequest = 12,
            ApprovedMutatedContactRequest = 13,
            ApprovedMutatedContactRequestWithManualChanges = 14,
            RejectedMutatedContactRequest = 15,
        }

        /// <summary>
        /// Passed to the procedure as its numeric value in a TinyInt parameter, 0 or 1.
        /// </summary>
        public enum Subscription : int
        {
            Unsubscribe = 0,
            Subscripe = 1,
        }
    }
}
