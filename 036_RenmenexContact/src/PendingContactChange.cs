/*
 * Holds a pending change to a contact as a list of rows, each pairing the stored value of one
 * field with the requested value and the value that will finally be saved. A constructor or
 * LoadPendingContactChange loads the two Contact objects and has FillListFromContacts turn them
 * into ValueList rows, each keyed by a label string. A caller may then change valueToUse on the
 * rows. The save, accept and deny methods read the contact id, the email and every other field
 * back out of ValueList by key and hand the result to the static and instance methods of Contact.
 * After a serialization round trip only ValueList and currentContactHistoryId are left, and those
 * are the only state the save, accept and deny methods use.
 */
using System;
using System.Collections.Generic;
using Renmenex.ContentUpdate;
using System.Web.UI.WebControls;

namespace Renmenex.Contact
{
    /// <summary>
    /// Marked serializable while both Contact fields are NonSerialized, so a stored copy carries
    /// the rows and the history id but not the loaded contacts.
    /// </summary>
    [Serializable()]
    public class PendingContactChange
    {
        /// <summary>
        /// Selects how the (int, PendingChangeType) constructor loads its data; the switch there
        /// acts only on NewContact.
        /// </summary>
        public enum PendingChangeType
        {
            ContactChange = 1,
            NewContact = 2,
        }

        /// <summary>
        /// Says how a row's value is meant to be edited. The numbers are distinct powers of two but
        /// have no Flags attribute, and each row takes exactly one of them.
        /// </summary>
        public enum ControlTypeToEdit
        {
            Textbox = 1,
            Checkbox = 2,
            DropDown = 4,
            NotEditable = 8
        }

        /// <summary>
        /// Per-row metadata: the key that identifies the row, its control type and up to two
        /// validators. The two shorter constructors chain to the four-argument one and pass null
        /// for the validators they lack.
        /// </summary>
        [Serializable()]
        public class ValueInformation
        {
            /// <summary>
            /// Used for rows without validation, such as dropdowns, checkboxes and non-editable
            /// rows; both validators stay null.
            /// </summary>
            public ValueInformation(string labelResolve, ControlTypeToEdit type)
                : this(labelResolve, type, null, null)
            {
            }

            /// <summary>
            /// One-validator form; AdditionalValidator stays null.
            /// </summary>
            public ValueInformation(string labelResolve, ControlTypeToEdit type, BaseValidator validator)
                : this(labelResolve, type, validator, null)
            {
            }

            /// <summary>
            /// Validator controls are not serialized, so after deserialization both properties read
            /// null even when the row was built with validators.
            /// </summary>
            [NonSerialized]
            private BaseValidator _validator = null;
            [NonSerialized]
            private BaseValidator _additionalValidator = null;

            /// <summary>
            /// All metadata passes through here. LabelIdentifier and ControlType have private
            /// setters, so they are fixed once the row is built; the validators can still be
            /// replaced.
            /// </summary>
            public ValueInformation(string labelResolve, ControlTypeToEdit type, BaseValidator validator, BaseValidator additionalValidator)
            {
                LabelIdentifier = labelResolve;
                ControlType = type;
                Validator = validator;
                AdditionalValidator = additionalValidator;
            }

            /// <summary>
            /// Lookup key for the row. Every method in this class that finds a row compares this
            /// string with one of the private static keys, so a key that matches no row makes that
            /// lookup return null.
            /// </summary>
            public string LabelIdentifier { get; private set; }

            /// <summary>
            /// Set from the constructor only; FillListFromContacts picks it per field.
            /// </summary>
            public ControlTypeToEdit ControlType { get; private set; }
           
            /// <summary>
            /// The main validator for the row. For Email it is a regular expression check; for the
            /// other rows that have one it is a RequiredFieldValidator created with Enabled =
            /// false.
            /// </summary>
            public BaseValidator Validator
            {
                get { return _validator; }
                set { _validator = value; }
            }

            /// <summary>
            /// Second validator; set only for the Email row, where it is the required-field check.
            /// </summary>
            public BaseValidator AdditionalValidator
            {
                get { return _additionalValidator; }
                set { _additionalValidator = value; }
            }

        }

        /// <summary>
        /// One row of ValueList, holding the three versions of a single field as untyped objects.
        /// </summary>
        [Serializable]
        public class PendingContactChangeValue
        {
            /// <summary>
            /// Metadata and lookup key of the row.
            /// </summary>
            public PendingContactChange.ValueInformation valueInformation { get; set; }
            /// <summary>
            /// Value taken from originalContact, the stored contact. GetDifferentListValues
            /// compares it with valueChangeRequest and CheckEmailCanBeUsed compares it with
            /// valueToUse.
            /// </summary>
            public object valueNLContact { get; set; }
            /// <summary>
            /// Value taken from pendingChange, the requested version. HasChangedValues compares
            /// valueToUse against this value, not against the original.
            /// </summary>
            public object valueChangeRequest { get; set; }
            /// <summary>
            /// Value written back to a Contact by FillContactFromValueListWithValuesToUse. It
            /// starts equal to valueChangeRequest and changes only when a caller sets it.
            /// </summary>
            public object valueToUse { get; set; }
        }

        /// <summary>
        /// Stored contact. It is read only while ValueList is being filled and is lost on
        /// serialization.
        /// </summary>
        [NonSerialized]
        protected Contact originalContact;
        /// <summary>
        /// Requested version of the contact. For NewContact this is the same object as
        /// originalContact.
        /// </summary>
        [NonSerialized]
        protected Contact pendingChange;

        /// <summary>
        /// Id of the contact history entry, passed to AcceptNewContactRequest,
        /// AcceptMutatedContactRequest, DeleteTheDeleteRequest and RejectContactRequest. Only the
        /// (int, PendingChangeType) constructor with NewContact, the two-int constructor and the
        /// CurrentContactHistoryId setter assign it; otherwise it stays 0.
        /// </summary>
        protected int currentContactHistoryId;

        /// <summary>
        /// Rows in the order FillListFromContacts adds them. It is public and mutable, and callers
        /// edit valueToUse through it.
        /// </summary>
        public List<PendingContactChange.PendingContactChangeValue> ValueList = new List<PendingContactChange.PendingContactChangeValue>();

        /// <summary>
        /// Leaves ValueList empty and all other fields unset.
        /// </summary>
        public PendingContactChange() { }

        /// <summary>
        /// Forwards with ContactChange. The switch in the target constructor has no case for that
        /// value, so this builds an object with an empty ValueList; LoadPendingContactChange is
        /// what fills one for an existing contact.
        /// </summary>
        public PendingContactChange(int contactID)
            : this(contactID, PendingContactChange.PendingChangeType.ContactChange)
        {}

        /// <summary>
        /// ID means a contact history id here; only the NewContact path uses it.
        /// </summary>
        public PendingContactChange(int ID, PendingChangeType type)
        {
            // Any type other than NewContact falls through with nothing loaded.
            switch (type)
            {
                case PendingChangeType.NewContact:
                    originalContact = null;
                    pendingChange = Contact.GetNewContactRequestFromContactHistory(ID);
                    // Both columns come from the one requested object, because a new contact has
                    // no stored version to compare against.
                    originalContact = pendingChange;
                    // Kept for SaveNewAcceptedContact and RejectContactRequest, which identify the
                    // request by this id.
                    currentContactHistoryId = ID;
                    // true leaves out the ContactID row, because a new contact has no id yet.
                    // Methods that look up ContactID therefore need an instance from another
                    // constructor or from LoadPendingContactChange.
                    FillListFromContacts(true);
                    break;
            }
          
            
        }

        /// <summary>
        /// Loads the stored contact and one change request for it, then appends rows including
        /// ContactID. It neither clears ValueList nor sets currentContactHistoryId. A second call
        /// appends a second set of rows, and Find then keeps returning the first set.
        /// </summary>
        public void LoadPendingContactChange(int contactId, int changeRequestId)
        {
            originalContact = Contact.GetUnchangedContact(contactId);
            pendingChange = Contact.GetChangeRequestForContact(contactId, changeRequestId);
            // Default overload, so the ContactID row is included.
            FillListFromContacts();
        }

        /// <summary>
        /// The history id doubles as the request key: the requested version is read from contact
        /// history and the id is stored for the later accept, delete or reject calls.
        /// </summary>
        public PendingContactChange(int contactID, int changeRequestId)
        {
            originalContact = Contact.GetUnchangedContact(contactID);
            // Uses the history lookup, unlike LoadPendingContactChange, which uses
            // GetChangeRequestForContact.
            pendingChange = Contact.GetNewContactRequestFromContactHistory(changeRequestId);
            currentContactHistoryId = changeRequestId;
            FillListFromContacts();
        }


        /// <summary>
        /// Diese Methode liefert alle Felder, die mit unterschiedlichen Werten im pendingchanges existieren.
        /// </summary>
        public List<PendingContactChange.PendingContactChangeValue> GetDifferentListValues()
        {
            // Returns a new list, but its elements are the same row objects held in ValueList, so
            // setting valueToUse on a returned row changes ValueList too. Order follows ValueList.
            List<PendingContactChange.PendingContactChangeValue> result = new List<PendingContactChange.PendingContactChangeValue>();
            // Values are compared by their own Equals, so a bool row such as TestRecipient or
            // Partner is listed as different when its value changes, just like a string row.
            result.AddRange(ValueList.FindAll(x =>
                !object.Equals(x.valueNLContact, x.valueChangeRequest)));

           return result;
        }


        /// <summary>
        /// Exposes the private Email key so code outside this class can find the email row in
        /// ValueList.
        /// </summary>
        public static string EmailIdentifierString
        {
            get { return PendingContactChange.Email; }
        }

        // Identifier
        private static readonly string ContactID = "ContactID";
        /// <summary>
        /// Keys that label each row and are used to find it again. Several keys beginning with adr
        /// map to Contact properties with other names, for example adrMiddleName to Middlename and
        /// adrJob_position to JobPosition, so the key is not always the property name.
        /// </summary>
        private static readonly string ContactTypeID = "ContactTypeID";
        private static readonly string SalutationID = "SalutationID";
        private static readonly string SalutationLongID = "SalutationLongID";
        private static readonly string TitleID = "TitleID";
        private static readonly string SurName = "SurName";
        private static readonly string FirstName = "FirstName";
        private static readonly string adrMiddleName = "adrMiddleName";
        private static readonly string Address1 = "Address1";
        private static readonly string Address2 = "Address2";
        private static readonly string PostBox = "PostBox";
        private static readonly string PostalCode = "PostalCode";
        private static readonly string City = "City";
        private static readonly string Region = "Region";
        private static readonly string adrDistrict = "adrDistrict";
        private static readonly string adrDistrictID = "adrDistrictID";
        private static readonly string CountryCode = "CountryCode";
        /// <summary>
        /// Also returned by EmailIdentifierString and used by CheckEmailCanBeUsed and
        /// GetEmailToUseFromValueList.
        /// </summary>
        private static readonly string Email = "Email";
        private static readonly string adrEmail2 = "adrEmail2";
        private static readonly string DateOfBirth = "DateOfBirth";
        private static readonly string SexID = "SexID";
        private static readonly string MaritalStatusID = "MaritalStatusID";
        private static readonly string LanguageID = "LanguageID";
        private static readonly string Password = "Password";
        private static readonly string Phone = "Phone";
        private static readonly string PhoneCompany = "PhoneCompany";
        private static readonly string adrPhone3 = "adrPhone3";
        private static readonly string adrPhone4 = "adrPhone4";
        private static readonly string adrPhone5 = "adrPhone5";
        private static readonly string Fax = "Fax";
        private static readonly string Mobile = "Mobile";
        private static readonly string Web = "Web";
        private static readonly string adrWeb2 = "adrWeb2";
        private static readonly string Company = "Company";
        private static readonly string CompanyFormation = "CompanyFormation";
        private static readonly string PositionID = "PositionID";
        private static readonly string adrJob_position = "adrJob_position";
        private static readonly string JobID = "JobID";
        private static readonly string adrJob = "adrJob";
        private static readonly string BranchID = "BranchID";
        private static readonly string adrBranch = "adrBranch";
        private static readonly string DepartementID = "DepartementID";
        private static readonly string adrDepartement = "adrDepartement";
        private static readonly string EmployeeID = "EmployeeID";
        private static readonly string adrEmployee = "adrEmployee";
        private static readonly string ContactStatus = "ContactStatus";
        private static readonly string MailFormatID = "MailFormatID";
        private static readonly string LastUserID = "LastUserID";
        private static readonly string BounceCounter = "BounceCounter";
        private static readonly string Comment = "Comment";
        private static readonly string Source = "Source";
        private static readonly string SubscriberDate = "SubscriberDate";
        private static readonly string LastUserDate = "LastUserDate";
        /// <summary>
        /// TestRecipient and Partner are the only Checkbox rows, and the only ones read back as
        /// bool? instead of string.
        /// </summary>
        private static readonly string TestRecipient = "TestRecipient";
        private static readonly string Username = "Username";
        private static readonly string Partner = "Partner";
        private static readonly string adrSupplement1 = "adrSupplement1";
        private static readonly string adrSupplement2 = "adrSupplement2";
        private static readonly string adrSupplement3 = "adrSupplement3";
        private static readonly string adrSupplement4 = "adrSupplement4";
        private static readonly string adrSupplement5 = "adrSupplement5";
        private static readonly string adrSupplementID1 = "adrSupplementID1";
        private static readonly string adrSupplementID2 = "adrSupplementID2";
        private static readonly string adrSupplementID3 = "adrSupplementID3";
        private static readonly string adrSupplementID4 = "adrSupplementID4";
        private static readonly string InvestorTypeID = "InvestorTypeID";
        private static readonly string adrInvestorType = "adrInvestorType";
        private static readonly string adrRegionID = "adrRegionID";

        /// <summary>
        /// Default fill, which includes the ContactID row.
        /// </summary>
        private void FillListFromContacts() { FillListFromContacts(false); }
        /// <summary>
        /// Adds one row per field in a fixed order, with original and requested values side by
        /// side. Both Contact fields must be loaded before the call, because every line
        /// dereferences them.
        /// </summary>
        private void FillListFromContacts(bool excludeContactID)
        {
            // Leaving ContactID out is used only on the NewContact path.
            if (!excludeContactID)
            {
                // Both columns take the original id, so the id can never show as changed. The save
                // methods read this row's valueNLContact as a string to find the contact.
                this.AddValueToList(ContactID, ControlTypeToEdit.NotEditable, this.originalContact.ContactID, this.originalContact.ContactID);
            }
            // Rows built through the four-argument overload get a ValueInformation without
            // validators.
            this.AddValueToList(ContactTypeID, ControlTypeToEdit.Textbox, this.originalContact.ContactTypeID, this.pendingChange.ContactTypeID);
            this.AddValueToList(SalutationID, ControlTypeToEdit.DropDown, this.originalContact.SalutationID, this.pendingChange.SalutationID);
            this.AddValueToList(SalutationLongID, ControlTypeToEdit.DropDown, this.originalContact.SalutationLongID, this.pendingChange.SalutationLongID);
            this.AddValueToList(TitleID, ControlTypeToEdit.DropDown, this.originalContact.TitleID, this.pendingChange.TitleID);
            this.AddValueToList(SurName, ControlTypeToEdit.Textbox, this.originalContact.SurName, this.pendingChange.SurName);
            this.AddValueToList(FirstName, ControlTypeToEdit.Textbox, this.originalContact.FirstName, this.pendingChange.FirstName);
            this.AddValueToList(adrMiddleName, ControlTypeToEdit.Textbox, this.originalContact.Middlename, this.pendingChange.Middlename);
            // Text rows with a validator build their ValueInformation inline. Each
            // RequiredFieldValidator here is created disabled, and the ID, ErrorMessage and Text
            // values are kept on the control.
            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Address1,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvAddress1", Enabled = false, ErrorMessage = "address_1", Text = "*" }
                ),
                this.originalContact.Address1, 
                this.pendingChange.Address1);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Address2,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvAddress2", Enabled = false, ErrorMessage = "address2", Text = "*" }
                ),
                this.originalContact.Address2, 
                this.pendingChange.Address2);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    PostBox,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvPostBox", Enabled = false, ErrorMessage = "postbox", Text = "*" }
                ),
                this.originalContact.PostBox, 
                this.pendingChange.PostBox);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    PostalCode,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvPostalCode", Enabled = false, ErrorMessage = "postalcode", Text = "*" }
                ),
                this.originalContact.PostalCode, 
                this.pendingChange.PostalCode);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    City,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvCity", Enabled = false, ErrorMessage = "city", Text = "*" }
                ),
                this.originalContact.City, 
                this.pendingChange.City);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Region,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvRegion", Enabled = false, ErrorMessage = "region", Text = "*" }
                ),
                this.originalContact.Region, 
                this.pendingChange.Region);

            // Region text and the RegionID dropdown are separate rows with separate keys, and both
            // are copied back separately.
            this.AddValueToList(adrRegionID, ControlTypeToEdit.DropDown, this.originalContact.RegionID, this.pendingChange.RegionID);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrDistrict,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvDistrict", Enabled = false, ErrorMessage = "district", Text = "*" }
                ),
                this.originalContact.District, 
                this.pendingChange.District);

            // District follows the same pattern: adrDistrict is the text row and adrDistrictID the
            // dropdown row.
            this.AddValueToList(adrDistrictID, ControlTypeToEdit.DropDown, this.originalContact.DistrictID, this.pendingChange.DistrictID);

            this.AddValueToList(CountryCode, ControlTypeToEdit.DropDown, this.originalContact.CountryCode, this.pendingChange.CountryCode);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Email,
                    ControlTypeToEdit.Textbox,
                    new RegularExpressionValidator() { ID = "rxvEmail", ValidationExpression = @"^[A-Za-z0-9](([_\.\-]?[a-zA-Z0-9]+)*)@([A-Za-z0-9]+)(([\.\-]?[a-zA-Z0-9]+)*)\.([A-Za-z]{2,})$", ErrorMessage = "email", Text = "*" },
                    new RequiredFieldValidator() { ID = "rfvEmail", Enabled = true, ErrorMessage = "email", Text = "*" }
                ),
                this.originalContact.Email, 
                this.pendingChange.Email);

            // The second email field has only a disabled required check, not the format
            // expression.
            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrEmail2,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvadrEmail2", Enabled = false, ErrorMessage = "email", Text = "*" }
                ),
                this.originalContact.Email2, this.pendingChange.Email2);

            // The value is passed as an untyped object; FillContactFromValueListWithValuesToUse
            // later reads it back with as string, so a value that is not a string is written back
            // as null.
            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    DateOfBirth,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvDateOfBirth", Enabled = false, ErrorMessage = "date_of_birth", Text = "*" }
                ),
                this.originalContact.DateOfBirth, 
                this.pendingChange.DateOfBirth);

            // Dropdown rows carry ids; the matching text rows, where present, use their own adr
            // keys.
            this.AddValueToList(SexID, ControlTypeToEdit.DropDown, this.originalContact.SexID, this.pendingChange.SexID);

            this.AddValueToList(MaritalStatusID, ControlTypeToEdit.DropDown, this.originalContact.MaritalStatusID, this.pendingChange.MaritalStatusID);

            this.AddValueToList(LanguageID, ControlTypeToEdit.DropDown, this.originalContact.LanguageID, this.pendingChange.LanguageID);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Password,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvPassword", Enabled = false, ErrorMessage = "password", Text = "*" }
                ),
                this.originalContact.Password, 
                this.pendingChange.Password);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Phone, ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvPhone", Enabled = false, ErrorMessage = "phone", Text = "*" }
                ),
                this.originalContact.Phone, 
                this.pendingChange.Phone);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    PhoneCompany, ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvPhoneCompany", Enabled = false, ErrorMessage = "phone_company", Text = "*" }
                ),
                this.originalContact.PhoneCompany, 
                this.pendingChange.PhoneCompany);

            // Phone3 to Phone5 have no validators, unlike Phone and PhoneCompany.
            this.AddValueToList(adrPhone3, ControlTypeToEdit.Textbox, this.originalContact.Phone3, this.pendingChange.Phone3);
            this.AddValueToList(adrPhone4, ControlTypeToEdit.Textbox, this.originalContact.Phone4, this.pendingChange.Phone4);
            this.AddValueToList(adrPhone5, ControlTypeToEdit.Textbox, this.originalContact.Phone5, this.pendingChange.Phone5);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Fax,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvFax", Enabled = false, ErrorMessage = "fax", Text = "*" }
                ),
                this.originalContact.Fax, 
                this.pendingChange.Fax);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Mobile,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvMobile", Enabled = false, ErrorMessage = "mobile", Text = "*" }
                ),
                this.originalContact.Mobile, 
                this.pendingChange.Mobile);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Web,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvWeb", Enabled = false, ErrorMessage = "web", Text = "*" }
                ),
                this.originalContact.Web, 
                this.pendingChange.Web);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrWeb2,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvadrWeb2", Enabled = false, ErrorMessage = "web", Text = "*" }
                ),
                this.originalContact.Web2, this.pendingChange.Web2);

            this.AddValueToList(Company, ControlTypeToEdit.Textbox, this.originalContact.Company, this.pendingChange.Company);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    CompanyFormation,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvCompanyFormation", Enabled = false, ErrorMessage = "companyformation", Text = "*" }
                ),
                this.originalContact.CompanyFormation, 
                this.pendingChange.CompanyFormation);

            this.AddValueToList(PositionID, ControlTypeToEdit.DropDown, this.originalContact.PositionID, this.pendingChange.PositionID);

            this.AddValueToList(adrJob_position, ControlTypeToEdit.Textbox, this.originalContact.JobPosition, this.pendingChange.JobPosition);

            this.AddValueToList(JobID, ControlTypeToEdit.DropDown, this.originalContact.JobID, this.pendingChange.JobID);

            this.AddValueToList(adrJob, ControlTypeToEdit.Textbox, this.originalContact.Job, this.pendingChange.Job);

            this.AddValueToList(BranchID, ControlTypeToEdit.DropDown, this.originalContact.BranchID, this.pendingChange.BranchID);

            this.AddValueToList(adrBranch, ControlTypeToEdit.Textbox, this.originalContact.Branch, this.pendingChange.Branch);

            this.AddValueToList(DepartementID, ControlTypeToEdit.DropDown, this.originalContact.DepartementID, this.pendingChange.DepartementID);

            this.AddValueToList(adrDepartement, ControlTypeToEdit.Textbox, this.originalContact.Departement, this.pendingChange.Departement);

            this.AddValueToList(EmployeeID, ControlTypeToEdit.DropDown, this.originalContact.EmployeeID, this.pendingChange.EmployeeID);

            this.AddValueToList(adrEmployee, ControlTypeToEdit.Textbox, this.originalContact.Employee, this.pendingChange.Employee);

            this.AddValueToList(ContactStatus, ControlTypeToEdit.DropDown, this.originalContact.ContactStatus, this.pendingChange.ContactStatus);

            this.AddValueToList(MailFormatID, ControlTypeToEdit.DropDown, this.originalContact.MailFormatID, this.pendingChange.MailFormatID);

            // NotEditable rows are still copied back from valueToUse by
            // FillContactFromValueListWithValuesToUse, except SubscriberDate and LastUserDate.
            this.AddValueToList(LastUserID, ControlTypeToEdit.NotEditable, this.originalContact.LastUserID, this.pendingChange.LastUserID);

            this.AddValueToList(BounceCounter, ControlTypeToEdit.NotEditable, this.originalContact.BounceCounter, this.pendingChange.BounceCounter);

            this.AddValueToList(Comment, ControlTypeToEdit.Textbox, this.originalContact.Comment, this.pendingChange.Comment);

            this.AddValueToList(Source, ControlTypeToEdit.NotEditable, this.originalContact.Source, this.pendingChange.Source);

            // SubscriberDate and LastUserDate are shown in the list, but
            // FillContactFromValueListWithValuesToUse has no line for them, so their values are
            // never written to a Contact.
            this.AddValueToList(SubscriberDate, ControlTypeToEdit.NotEditable, this.originalContact.SubscriberDate, this.pendingChange.SubscriberDate);

            this.AddValueToList(LastUserDate, ControlTypeToEdit.NotEditable, originalContact.LastUserDate, pendingChange.LastUserDate);

            // The bool goes in boxed; GetDifferentListValues compares it through object.Equals and
            // the fill method unboxes it as bool?.
            this.AddValueToList(TestRecipient, ControlTypeToEdit.Checkbox, this.originalContact.TestRecipient, this.pendingChange.TestRecipient);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    Username,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvUsername", Enabled = false, ErrorMessage = "username", Text = "*" }
                ),
                this.originalContact.Username, 
                this.pendingChange.Username);

            this.AddValueToList(Partner, ControlTypeToEdit.Checkbox, this.originalContact.Partner, this.pendingChange.Partner);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrSupplement1,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvadrSupplement1", Enabled = false, ErrorMessage = "info", Text = "*" }
                ),
                this.originalContact.Supplement1, this.pendingChange.Supplement1);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrSupplement2,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvadrSupplement2", Enabled = false, ErrorMessage = "info", Text = "*" }
                ),
                this.originalContact.Supplement2, this.pendingChange.Supplement2);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrSupplement3,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvadrSupplement3", Enabled = false, ErrorMessage = "info", Text = "*" }
                ),
                this.originalContact.Supplement3, this.pendingChange.Supplement3);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrSupplement4,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvadrSupplement4", Enabled = false, ErrorMessage = "info", Text = "*" }
                ),
                this.originalContact.Supplement4, this.pendingChange.Supplement4);

            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrSupplement5,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvadrSupplement5", Enabled = false, ErrorMessage = "info", Text = "*" }
                ),
                this.originalContact.Supplement5, this.pendingChange.Supplement5);

            // Supplement id rows run 1 to 4, while the supplement text rows run 1 to 5.
            this.AddValueToList(adrSupplementID1, ControlTypeToEdit.DropDown, this.originalContact.Supplement1ID, this.pendingChange.Supplement1ID);
            this.AddValueToList(adrSupplementID2, ControlTypeToEdit.DropDown, this.originalContact.Supplement2ID, this.pendingChange.Supplement2ID);
            this.AddValueToList(adrSupplementID3, ControlTypeToEdit.DropDown, this.originalContact.Supplement3ID, this.pendingChange.Supplement3ID);
            this.AddValueToList(adrSupplementID4, ControlTypeToEdit.DropDown, this.originalContact.Supplement4ID, this.pendingChange.Supplement4ID);

            // The last two rows cover the investor type as an id and as text.
            this.AddValueToList(
                InvestorTypeID,
                ControlTypeToEdit.DropDown,
                this.originalContact.InvestorTypeID,
                this.pendingChange.InvestorTypeID
            );

            // The ErrorMessage here is plain text with a space, unlike the lowercase keys on the
            // other validators.
            this.AddValueToList(
                new PendingContactChange.ValueInformation(
                    adrInvestorType,
                    ControlTypeToEdit.Textbox,
                    new RequiredFieldValidator() { ID = "rfvInvestorType", Enabled = false, ErrorMessage = "Investor Type", Text = "*" }
                ),
                this.originalContact.InvestorType,
                this.pendingChange.InvestorType
            );
        }

        /// <summary>
        /// Shorthand for rows without validators; it wraps the key and control type in a
        /// ValueInformation.
        /// </summary>
        private void AddValueToList(string labelText, ControlTypeToEdit labelType, object originalValue, object pendingChangeValue)
        {
            this.AddValueToList(
                new PendingContactChange.ValueInformation(labelText, labelType),
                originalValue,
                pendingChangeValue); 
        }

        /// <summary>
        /// Every row goes through here, so every row starts with valueToUse equal to
        /// valueChangeRequest, and HasChangedValues stays false until a caller edits a row.
        /// </summary>
        private void AddValueToList(PendingContactChange.ValueInformation labelIdentifier, object originalValue, object pendingChangeValue)
        {
            this.ValueList.Add
            (
                new PendingContactChange.PendingContactChangeValue()
                {
                    valueInformation = labelIdentifier,
                    valueNLContact = originalValue,
                    valueChangeRequest = pendingChangeValue,
                    valueToUse = pendingChangeValue
                }
            );
        }


        /// <summary>
        /// True once any row's valueToUse no longer equals its requested value. This is how an
        /// override of the request is detected, and the accept methods pass it on.
        /// </summary>
        public bool HasChangedValues
        {
            get
            {
                // An empty ValueList leaves this false.
                bool changed = false;
                foreach (PendingContactChange.PendingContactChangeValue value in this.ValueList)
                {
                    // Each pass overwrites the flag and the loop breaks on the first difference,
                    // so the result is that first difference. For example, a City request of Bern
                    // with valueToUse set to Basel gives Equals false, so the property returns
                    // true.
                    changed = !value.valueChangeRequest.Equals(value.valueToUse);
                    if (changed) break;
                }
                return changed;
            }
        }

        /// <summary>
        /// Write-only. It lets a caller supply the history id when the instance was filled by
        /// LoadPendingContactChange, which does not set it.
        /// </summary>
        public int CurrentContactHistoryId
        {
            set { currentContactHistoryId = value; }
        }

        /// <summary>
        /// Applies the edited values to the existing contact and approves the pending request.
        /// Returns false without touching anything when the ContactID row's value is empty or not
        /// an integer.
        /// </summary>
        public bool SaveChangeRequest()
        {
            // Finds the ContactID row by key and reads the stored id, not the requested one; as
            // string gives null for a value that is not a string.
            string id = this.ValueList.Find(x => string.Equals(x.valueInformation.LabelIdentifier, PendingContactChange.ContactID)).valueNLContact as string;

            int outTest;
            // For example, "42" passes, while "" or "abc" return false. The parsed number is used
            // only as a check here, and the string goes on to the Contact constructor.
            if (string.IsNullOrEmpty(id) || !int.TryParse(id, out outTest))
                return false;

            // A Contact built from the id receives the values from ValueList.
            Contact contact = new Contact(id);

            // Fields whose row is missing or whose lookup throws keep whatever the Contact
            // constructor gave them.
            this.FillContactFromValueListWithValuesToUse(contact);

            // When the copied LastUserID is "0", it is replaced with the id from
            // Identity.ContactId before approval.
            if(contact.LastUserID == "0") contact.LastUserID = Identity.ContactId.ToString();
            if(contact.LastUserID == "0") contact.LastUserID = Identity.ContactId.ToString();
            // Passes whether the caller overrode any requested value, as computed by
            // HasChangedValues.
            return contact.ApproveChangeRequest(this.HasChangedValues);
        }

        /// <summary>
        /// Antrag verwerfen.
        /// </summary>
        public bool DenyChangeRequest()
        {
            // Same id lookup and check as SaveChangeRequest.
            string id = this.ValueList.Find(x => string.Equals(x.valueInformation.LabelIdentifier, PendingContactChange.ContactID)).valueNLContact as string;

            int outTest;
            if (string.IsNullOrEmpty(id) || !int.TryParse(id, out outTest))
                return false;

            // Here the parsed integer id is passed on, not the string.
            return Contact.DenyChangeRequest(outTest);
        }


        /// <summary>
        /// Speichert den angelegten Antrag in der Datenbank.
        /// </summary>
        public bool SaveNewAcceptedContact()
        {
            // Starts from an empty Contact, because the new-contact path has no ContactID row to
            // load from.
            Contact contact = new Contact();

            this.FillContactFromValueListWithValuesToUse(contact);

            // The request is identified by currentContactHistoryId, so the instance needs that id
            // set before this call.
            return contact.AcceptNewContactRequest(this.HasChangedValues, currentContactHistoryId);
        }

        /// <summary>
        /// Entfernt die Mutations und alle Info zu den Mutationen
        /// </summary>
        public bool SaveAcceptedMutatedContact()
        {
            // Same id lookup and check as SaveChangeRequest.
            string id = this.ValueList.Find(x => string.Equals(x.valueInformation.LabelIdentifier, PendingContactChange.ContactID)).valueNLContact as string;

            int outTest;
            if (string.IsNullOrEmpty(id) || !int.TryParse(id, out outTest))
                return false;


            // CheckEmailCanBeUsed returns true or throws, so an address that is already in use
            // reaches the caller as an exception, not as a false result.
            if (!CheckEmailCanBeUsed(outTest)) return false;

            // The email check runs before a Contact is built or filled.
            Contact contact = new Contact(id);

            this.FillContactFromValueListWithValuesToUse(contact);

            // Uses both the override flag and the history id, like SaveNewAcceptedContact.
            return contact.AcceptMutatedContactRequest(this.HasChangedValues, currentContactHistoryId);
        }

        /// <summary>
        /// Compares the final email with the stored one through ToString. An unchanged email passes
        /// without a lookup; a changed one is passed with the contact id to
        /// Contact.CheckEmailExceptForContact.
        /// </summary>
        private bool CheckEmailCanBeUsed(int contactId)
        {
            var valueEmail = this.ValueList.Find(pccv => pccv.valueInformation.LabelIdentifier == EmailIdentifierString);
            // Text comparison, so values that differ only in type but print the same count as
            // unchanged.
            if (valueEmail.valueToUse.ToString() == valueEmail.valueNLContact.ToString())
            {
                return true;
            }
            else if (Contact.CheckEmailExceptForContact(valueEmail.valueToUse.ToString(), contactId))
            {
                // Reached when the lookup accepts the new address for this contact.
                return true;
            }
            else
            {
                // The message includes the rejected address and is the only way this method
                // reports a refusal.
                throw new Exception(
                    string.Format("The e-Mail '{0}' for this contact is already used by a different existing active contact. please change it.", valueEmail.valueToUse)
                );
            }
        }
        /// <summary>
        /// Returns the email that would be saved, or an empty string when there is no Email row or
        /// its valueToUse is null.
        /// </summary>
        public string GetEmailToUseFromValueList()
        {
            var valueEmail = this.ValueList.Find(pccv => pccv.valueInformation.LabelIdentifier == EmailIdentifierString);
            // Both checks are needed: Find returns null when no row has the Email key.
            if (valueEmail != null && valueEmail.valueToUse != null )
            {
                return valueEmail.valueToUse.ToString();
            }
            else
            {
                return string.Empty;
            }
        }
        /// <summary>
        /// Applays the Deletion Request and deletes the entire Contact.
        /// Returns the Result (TRUE if succesfull - FALSE if not or Failure during Execution)
        /// </summary>
        /// <returns>TRUE if Succesfull</returns>
        public bool ApplyDeleteRequest()
        {
           // Stays false when the contact id is empty or "0", so nothing is updated or deleted in
           // that case.
           bool result = false;
           // Same ContactID row lookup as the other save methods, without the integer check.
           string id = this.ValueList.Find(x => string.Equals(x.valueInformation.LabelIdentifier, PendingContactChange.ContactID)).valueNLContact as string;
           Contact contact = new Contact(id);
           // Both the status update and the removal of the request require a loaded, non-empty,
           // non-zero id.
           if (contact.ContactID != string.Empty && contact.ContactID != "0")
           {
                contact.ContactStatus = "99";
                // The contact is updated first, and the request is removed only after that.
                contact.Update();
                // The return value reports only the removal of the request record, found by
                // currentContactHistoryId.
                result = Contact.DeleteTheDeleteRequest(currentContactHistoryId);
           }
           return result;
        }

        /// <summary>
        /// Denies the Deletion Request and clears the Delete Request Flag.
        /// </summary>
        /// <returns>TRUE on Success</returns>
        public bool DenyDeleteRequest()
        {
            // Removes only the request record for currentContactHistoryId; no contact is loaded or
            // changed here.
            return Contact.DeleteTheDeleteRequest(currentContactHistoryId);
        }

        public bool RejectContactRequest()
        {
            // Delegates entirely to Contact, using currentContactHistoryId as the only input.
            return Contact.RejectContactRequest(currentContactHistoryId);
        }

        /// <summary>
        /// Copies each row's valueToUse into the matching Contact property by key. Each assignment
        /// has its own try/catch, so a missing row or a throwing setter skips just that field and
        /// the rest are still copied. The ContactID, SubscriberDate and LastUserDate rows have no
        /// line here.
        /// </summary>
        private void FillContactFromValueListWithValuesToUse(Contact contact)
        {
            // as string makes a value that is not a string arrive as null, not as an exception.
            try      { contact.TitleID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.TitleID)).valueToUse as string; }        catch { }
            try      { contact.FirstName = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.FirstName)).valueToUse as string; }    catch { }
            try      { contact.SurName = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.SurName)).valueToUse as string; }         catch { }
            try      { contact.SalutationID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.SalutationID)).valueToUse as string; }        catch { }
            try      { contact.SalutationLongID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.SalutationLongID)).valueToUse as string; }        catch { }
            try      { contact.Address1 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Address1)).valueToUse as string; }        catch { }
            try      { contact.Address2 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Address2)).valueToUse as string; }        catch { }
            try      { contact.PostBox = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.PostBox)).valueToUse as string; }        catch { }
            try      { contact.PostalCode= this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.PostalCode)).valueToUse as string; }        catch { }
            try      { contact.City = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.City)).valueToUse as string; }        catch { }
            try      { contact.Region= this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Region)).valueToUse as string; }        catch { }
            try      { contact.CountryCode = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.CountryCode)).valueToUse as string; }        catch { }
            try      { contact.Email = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Email)).valueToUse as string; }        catch { }
            try      { contact.DateOfBirth= this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.DateOfBirth)).valueToUse as string; }        catch { }
            try      { contact.SexID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.SexID)).valueToUse as string; }        catch { }
            try      { contact.MaritalStatusID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.MaritalStatusID)).valueToUse as string; }        catch { }
            try      { contact.LanguageID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.LanguageID)).valueToUse as string; }        catch { }
            try      { contact.Password = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Password)).valueToUse as string; }        catch { }
            try      { contact.Phone = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Phone)).valueToUse as string; }        catch { }
            try      { contact.PhoneCompany = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.PhoneCompany)).valueToUse as string; }        catch { }
            try      { contact.Fax= this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Fax)).valueToUse as string; }        catch { }
            try      { contact.Mobile = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Mobile)).valueToUse as string; }        catch { }
            try      { contact.Web = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Web)).valueToUse as string; }        catch { }
            try      { contact.Company = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Company)).valueToUse as string; }        catch { }
            try      { contact.CompanyFormation = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.CompanyFormation)).valueToUse as string; }        catch { }
            try      { contact.PositionID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.PositionID)).valueToUse as string; }        catch { }
            try      { contact.JobID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.JobID)).valueToUse as string; }        catch { }
            try      { contact.BranchID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.BranchID)).valueToUse as string; }        catch { }
            try      { contact.DepartementID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.DepartementID)).valueToUse as string; }        catch { }
            try      { contact.EmployeeID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.EmployeeID)).valueToUse as string; }        catch { }
            try      { contact.ContactStatus = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.ContactStatus)).valueToUse as string; }        catch { }
            try      { contact.MailFormatID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.MailFormatID)).valueToUse as string; }        catch { }
            // Copied like any other field; SaveChangeRequest may then replace a value of "0".
            try      { contact.LastUserID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.LastUserID)).valueToUse as string; }        catch { }
            try      { contact.BounceCounter = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.BounceCounter)).valueToUse as string; }        catch { }
            try      { contact.Comment= this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Comment)).valueToUse as string; }        catch { }
            try      { contact.Source = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Source)).valueToUse as string; }        catch { }
            try      { contact.ContactTypeID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.ContactTypeID)).valueToUse as string; }        catch { }
            // A null or non-bool value becomes false through GetValueOrDefault, so a missing box
            // is never written as null.
            try      { contact.TestRecipient = (this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.TestRecipient)).valueToUse as bool?).GetValueOrDefault(false); }        catch { }
            // Keys with the adr prefix are looked up here under the same static field names used
            // in FillListFromContacts, so renaming a key keeps both sides in step.
            try      { contact.Middlename = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrMiddleName)).valueToUse as string; }        catch { }
            try      { contact.JobPosition = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrJob_position)).valueToUse as string; }        catch { }
            try      { contact.Job = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrJob)).valueToUse as string; }        catch { }
            try      { contact.Branch = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrBranch)).valueToUse as string; }        catch { }
            try      { contact.Departement = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrDepartement)).valueToUse as string; }        catch { }
            try      { contact.Employee = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrEmployee)).valueToUse as string; }        catch { }
            try      { contact.Phone3 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrPhone3)).valueToUse as string; }        catch { }
            try      { contact.Phone4 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrPhone4)).valueToUse as string; }        catch { }
            try      { contact.Phone5 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrPhone5)).valueToUse as string; }        catch { }
            try      { contact.Email2 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrEmail2)).valueToUse as string; }        catch { }
            try      { contact.Web2 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrWeb2)).valueToUse as string; }        catch { }
            try      { contact.Supplement1 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplement1)).valueToUse as string; }        catch { }
            try      { contact.Supplement2 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplement2)).valueToUse as string; }        catch { }
            try      { contact.Supplement3 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplement3)).valueToUse as string; }        catch { }
            try      { contact.Supplement4 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplement4)).valueToUse as string; }        catch { }
            try      { contact.Supplement5 = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplement5)).valueToUse as string; }        catch { }
            try      { contact.Supplement1ID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplementID1)).valueToUse as string; }        catch { }
            try      { contact.Supplement2ID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplementID2)).valueToUse as string; }        catch { }
            try      { contact.Supplement3ID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplementID3)).valueToUse as string; }        catch { }
            try      { contact.Supplement4ID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrSupplementID4)).valueToUse as string; }        catch { }
            // RegionID is copied after Region, so both the text and the id reach the contact.
            try      { contact.RegionID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrRegionID)).valueToUse as string; }        catch { }
            try      { contact.District= this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrDistrict)).valueToUse as string; }        catch { }
            try      { contact.DistrictID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrDistrictID)).valueToUse as string; }        catch { }
            try      { contact.Username = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Username)).valueToUse as string; }        catch { }
            // Same bool? handling as TestRecipient; anything that is not a bool becomes false.
            try      { contact.Partner = (this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.Partner)).valueToUse as bool?).GetValueOrDefault(false); }        catch { }
            try      { contact.InvestorTypeID = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.InvestorTypeID)).valueToUse as string; }        catch { }
            // Last field copied; the text and id forms of the investor type are written
            // separately.
            try      { contact.InvestorType = this.ValueList.Find(x => x.valueInformation.LabelIdentifier.Equals(PendingContactChange.adrInvestorType)).valueToUse as string; }        catch { }
        }
    }
}
