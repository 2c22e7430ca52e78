/*
 * Holds one row of CR_OFFER as a plain object. Load fills the properties from the row whose
 * offer_id equals OfferID. Save hands the editable values to the CR_SaveOffert stored procedure,
 * and Delete only sets the row's status to 0, so OfferID must be set before any of the three.
 * ContactName and Owner build Contact objects on each read instead of storing them. The
 * display-name properties such as BusinessUnit, OfferType and UserName are not filled here;
 * Offers.Load sets them from its joined query.
 */
using System;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    //Instanz
    public class Offer
    {
        #region Constructors

        /// <summary>
        /// Strings start empty and ids start at 0, so an offer saved without further edits passes
        /// empty strings rather than nulls. Status starts at 1, the value Offers.Load filters on.
        /// The date properties stay at DateTime.MinValue, which Save sends as NULL.
        /// </summary>
        public Offer()
        {
            Path = "";
            Prio = 0;
            Status = 1;
            PartnerID = 0;
            OfferNr = "";
            Partner = "";
            Rating = "";
            Subscription = "";
            Service = "";
            Licencefee = "";
            OfferStatusID = 0;
            Notice = "";
            ResponsibleID = 0;
            ProjectTypeID = 0;
            BusinessUnitID = 0;
            ContactID = 0;
            CompanyID = 0;
            OfferID = 0;
        }

        #endregion

        #region Properties

        public int OfferID { get; set; }
        public int CompanyID { get; set; }
        public int ContactID { get; set; }
        public int BusinessUnitID { get; set; }
        public int ProjectTypeID { get; set; }
        public int ResponsibleID { get; set; }
        public DateTime OfferDate { get; set; }
        /// <summary>
        /// Uses the current culture's short date pattern, so an unset OfferDate shows as the short
        /// form of DateTime.MinValue.
        /// </summary>
        public string OfferDateString { get { return OfferDate.ToShortDateString(); } }
        public string Notice { get; set; }
        public int OfferStatusID { get; set; }
        public string Licencefee { get; set; }
        public string Service { get; set; }
        public string Subscription { get; set; }
        public string Rating { get; set; }
        public DateTime Startdate { get; set; }
        public DateTime Enddate { get; set; }
        public string Partner { get; set; }
        public string OfferNr { get; set; }
        public int PartnerID { get; set; }
        public int Status { get; set; }
        public string Path { get; set; }
        public int Prio { get; set; }
        public DateTime Created { get; set; }
        public DateTime Modified { get; set; }
        public int OwnerID { get; set; }
        public string BusinessUnit { get; set; }
        public string OfferType { get; set; }
        public string ActivityStatus { get; set; }
        public string UserName { get; set; }
        public string ProjectType { get; set; }
        public int OfferTypeID { get; set; }
        /// <summary>
        /// Computed anew on every read through LoadContactName, so the contact is built again each
        /// time.
        /// </summary>
        public string ContactName { get { return LoadContactName(); } }
        /// <summary>
        /// A new Contact is built from the text of OwnerID on every read; nothing is cached.
        /// </summary>
        public Contact Owner { get { return new Contact(OwnerID.ToString()); } }
        

        #endregion

        #region Methods

        public void Load()
        {
            // Any OfferID of 0 or more is queried. If no row matches, every property keeps its
            // current value.
            if (OfferID > -1)
            {
                // licencefee, service and subscription are converted to varchar(12) in SQL, so
                // they arrive as text for the string properties. path, created and modified are
                // selected but not copied below, so Path, Created and Modified keep their prior
                // values.
                string Query = "select CR_OFFER.offer_id, CR_OFFER.fk_company_id, CR_OFFER.fk_contact_id, CR_OFFER.fk_businessunit_id, CR_OFFER.fk_responsible_id, CR_OFFER.offerdate, CR_OFFER.fk_activitystatus_id, \r\n                 CR_OFFER.notice, Convert(varchar(12), CR_OFFER.licencefee) as licencefee, Convert(varchar(12), CR_OFFER.service) as service, Convert(varchar(12), CR_OFFER.subscription) as subscription, CR_OFFER.rating, CR_OFFER.startdate, CR_OFFER.enddate, CR_OFFER.partner, CR_OFFER.offer_nr, \r\n                 CR_OFFER.fk_partner_id, CR_OFFER.status, CR_OFFER.path, CR_OFFER.priority, CR_OFFER.created, CR_OFFER.modified, CR_OFFER.fk_owner_id, CR_OFFER.fk_offertype_id, CR_OFFER.fk_projecttype_id \r\n                 FROM CR_OFFER \r\n\t             WHERE CR_OFFER.offer_id= @OfferId ";
                SqlDataReader reader = DB.ExecuteReader(Query, new SqlParameter("OfferId", OfferID));

                // At most one row is read, since offer_id is matched exactly.
                if (reader.Read())
                {
                    OfferID = DBTools.ToInt32(reader["offer_id"]);
                    CompanyID = DBTools.ToInt32(reader["fk_company_id"]);
                    ContactID = DBTools.ToInt32(reader["fk_contact_id"]);
                    OfferTypeID = DBTools.ToInt32(reader["fk_offertype_id"]);
                    BusinessUnitID = DBTools.ToInt32(reader["fk_businessunit_id"]);
                    ProjectTypeID = DBTools.ToInt32(reader["fk_projecttype_id"]);
                    ResponsibleID = DBTools.ToInt32(reader["fk_responsible_id"]);
                    OfferDate = DBTools.ToDateTime(reader["offerdate"]);
                    Notice = DBTools.ToString(reader["notice"]);
                    OwnerID = DBTools.ToInt32(reader["fk_owner_id"]);
                    OfferStatusID = DBTools.ToInt32(reader["fk_activitystatus_id"]);
                    Licencefee = DBTools.ToString(reader["licencefee"]);
                    Service = DBTools.ToString(reader["service"]);
                    Subscription = DBTools.ToString(reader["subscription"]);
                    Rating = DBTools.ToString(reader["rating"]);
                    Startdate = DBTools.ToDateTime(reader["startdate"]);
                    Enddate = DBTools.ToDateTime(reader["enddate"]);
                    Partner = DBTools.ToString(reader["partner"]);
                    OfferNr = DBTools.ToString(reader["offer_nr"]);
                    PartnerID = DBTools.ToInt32(reader["fk_partner_id"]);
                    Status = DBTools.ToInt32(reader["status"]);
                    Prio = DBTools.ToInt32(reader["priority"]);
                }
                reader.Close();
            }
        }

        public void Save()
        {
            // The array length has to equal the number of entries filled below, here 21.
            SqlParameter[] sqlParameters = new SqlParameter[21];
            sqlParameters[0] = new SqlParameter("@offer_id", System.Data.SqlDbType.Int) { Value = OfferID };
            sqlParameters[1] = new SqlParameter("@fk_company_id", System.Data.SqlDbType.Int) { Value = CompanyID };
            sqlParameters[2] = new SqlParameter("@fk_contact_id", System.Data.SqlDbType.Int) { Value = ContactID };
            sqlParameters[3] = new SqlParameter("@fk_offertype_id", System.Data.SqlDbType.Int) { Value = OfferTypeID };
            sqlParameters[4] = new SqlParameter("@fk_activitystatus_id", System.Data.SqlDbType.Int) { Value = OfferStatusID };
            sqlParameters[5] = new SqlParameter("@fk_projecttype_id", System.Data.SqlDbType.Int) { Value = ProjectTypeID };
            sqlParameters[6] = new SqlParameter("@fk_responsible_id", System.Data.SqlDbType.Int) { Value = ResponsibleID };
            // DateTime.MinValue, the value of an unset date, is sent as DBNull so the column is
            // stored as NULL; Startdate and Enddate follow the same rule below.
            sqlParameters[7] = new SqlParameter("@offerdate", System.Data.SqlDbType.DateTime) { Value = OfferDate == DateTime.MinValue ? (object)DBNull.Value : (object)OfferDate };
            sqlParameters[8] = new SqlParameter("@notice", System.Data.SqlDbType.Text) { Value = Notice };
            sqlParameters[9] = new SqlParameter("@status", System.Data.SqlDbType.Int) { Value = Status };
            sqlParameters[10] = new SqlParameter("@priority", System.Data.SqlDbType.Int) { Value = Prio };
            // These four text values are declared as NVarChar with a size of 50, while Load reads
            // three of them back through varchar(12) conversions.
            sqlParameters[11] = new SqlParameter("@licencefee", System.Data.SqlDbType.NVarChar, 50) { Value = Licencefee };
            sqlParameters[12] = new SqlParameter("@service", System.Data.SqlDbType.NVarChar, 50) { Value = Service };
            sqlParameters[13] = new SqlParameter("@subscription", System.Data.SqlDbType.NVarChar, 50) { Value = Subscription };
            sqlParameters[14] = new SqlParameter("@rating", System.Data.SqlDbType.NVarChar, 50) { Value = Rating };
            sqlParameters[15] = new SqlParameter("@startdate", System.Data.SqlDbType.DateTime) { Value = Startdate == DateTime.MinValue ? (object)DBNull.Value : (object)Startdate };
            sqlParameters[16] = new SqlParameter("@enddate", System.Data.SqlDbType.DateTime) { Value = Enddate == DateTime.MinValue ? (object)DBNull.Value : (object)Enddate };
            sqlParameters[17] = new SqlParameter("@partner", System.Data.SqlDbType.NVarChar, 50) { Value = Partner };
            sqlParameters[18] = new SqlParameter("@fk_partner_id", System.Data.SqlDbType.Int) { Value = PartnerID };
            sqlParameters[19] = new SqlParameter("@path", System.Data.SqlDbType.NVarChar, 128) { Value = Path };
            sqlParameters[20] = new SqlParameter("@fk_owner_id", System.Data.SqlDbType.NVarChar, 100) { Value = OwnerID };
            // The procedure receives offer_id with the other values, so whether a row is inserted
            // or updated is decided inside CR_SaveOffert.
            DB.ExecuteNonQuerySP("CR_SaveOffert", sqlParameters);
        }

        public void Delete()
        {
            // Soft delete: the row stays in CR_OFFER with status 0, and Offers.Load leaves it out
            // because it only selects status = 1.
            string Query = "UPDATE CR_OFFER SET status = 0 WHERE offer_id = @OfferId ";
            DB.ExecuteNonQuery(Query, new SqlParameter("OfferId", OfferID));
        }

        private string LoadContactName()
        {
            // Without a positive ContactID no contact is built and the name is empty; otherwise
            // the result is FirstName, a space and SurName, so first name A and surname B give "A
            // B".
            if (ContactID > 0)
            {
                Contact tempContact = new Contact(ContactID.ToString());
                return tempContact.FirstName + " " + tempContact.SurName;
            }
            else
                return "";
        }

        #endregion
    }
}
