/*
 * Builds the list of active offers for one contact or company, with the display names of each
 * offer's business unit, offer type, activity status, project type and responsible user. Set
 * LanguageID, ContactID and optionally MaxRows, then call Load, which appends the rows to this
 * list; the constructor loads nothing.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

namespace Renmenex.Contact
{
    //Collection
    public class Offers : List<Offer>
    {
        #region Constructors

        public Offers()
        {
            LanguageID = 0;
            MaxRows = 0;
        }

        #endregion

        #region Properties

        public int LanguageID { get; set; }
        /// <summary>
        /// A value of 0 or less means no limit; a positive value becomes a TOP clause in the query.
        /// </summary>
        public int MaxRows { get; set; }
        public int ContactID { get; set; }

        #endregion

        #region Methods

        public void Load()
        {
            // The contact is built only to read ContactTypeID, which decides below whether
            // ContactID names a company or a person.
            Contact loadContact = new Contact(ContactID.ToString());

            // With MaxRows 5 the text starts "SELECT Top 5 CR_OFFER.offer_id, ..."; MaxRows is an
            // int, so only a number enters the string. The inner joins drop offers without a
            // matching business unit, offer type, activity status, project type or responsible
            // contact. Three lookup tables are also filtered to LanguageId, so an offer whose
            // names are missing in that language is left out. CR_PROJECTTYPE has no language
            // filter.
            string query = "SELECT " + (MaxRows > 0 ? "Top " + MaxRows : "")
                + " CR_OFFER.offer_id, CR_OFFER.fk_company_id, CR_OFFER.fk_contact_id, CR_OFFER.fk_businessunit_id, CR_OFFER.fk_responsible_id, CR_OFFER.offerdate, CR_OFFER.fk_activitystatus_id, \r\n\t\t\t CR_OFFER.notice, Convert(varchar(12), CR_OFFER.licencefee) as licencefee, Convert(varchar(12), CR_OFFER.service) as service, Convert(varchar(12), CR_OFFER.subscription) as subscription, CR_OFFER.rating, CR_OFFER.startdate, CR_OFFER.enddate, CR_OFFER.partner, CR_OFFER.offer_nr, \r\n\t\t\t CR_OFFER.fk_partner_id, CR_OFFER.status, CR_OFFER.path, CR_OFFER.priority, CR_OFFER.created, CR_OFFER.modified, CR_OFFER.fk_owner_id, CR_OFFER.fk_offertype_id, CR_OFFER.fk_projecttype_id, \r\n\t\t\t CR_BUSINESSUNIT.unitname, CR_OFFERTTYPE.typename, CR_ACTIVITYSTATUS.statusname, CR_PROJECTTYPE.projecttype, NL_CONTACT.username\r\n\t\t\t FROM CR_OFFER inner join CR_BUSINESSUNIT on CR_OFFER.fk_businessunit_id = CR_BUSINESSUNIT.businessunit_id inner join \r\n\t\t\t CR_OFFERTTYPE on CR_OFFER.fk_offertype_id=CR_OFFERTTYPE.offerttype_id inner join CR_ACTIVITYSTATUS on CR_OFFER.fk_activitystatus_id=CR_ACTIVITYSTATUS.activitystatus_id \r\n\t\t\t inner join CR_PROJECTTYPE on CR_OFFER.fk_projecttype_id=CR_PROJECTTYPE.projecttype_id inner join NL_CONTACT on CR_OFFER.fk_responsible_id=NL_CONTACT.contact_id \r\n\t\t\t WHERE CR_OFFER.status=1 AND CR_BUSINESSUNIT.fk_language_id=@LanguageId AND CR_ACTIVITYSTATUS.fk_language_id=@LanguageId AND CR_OFFERTTYPE.fk_language_id=@LanguageId ";

            // ContactTypeID "2" makes ContactID match fk_company_id, so every offer made to that
            // company is listed; any other type matches the offer's own fk_contact_id.
            if (loadContact.ContactTypeID == "2")
            {
                query += " AND CR_OFFER.fk_company_id= @ContactId ";
            }
            else
            {
                query += " AND CR_OFFER.fk_contact_id= @ContactId ";
            }
            // Newest offer date first, and on equal dates the highest offer id first; combined
            // with TOP this keeps the most recent MaxRows offers.
            query += " ORDER BY CR_OFFER.offerdate desc, CR_OFFER.offer_id desc ";

            // The single ContactId parameter serves whichever column was chosen above.
            SqlDataReader reader = DB.ExecuteReader(query, new SqlParameter("LanguageId", LanguageID), new SqlParameter("ContactId", ContactID));

            while (reader.Read())
            {
                Offer offer = new Offer();
                offer.OfferID = DBTools.ToInt32(reader["offer_id"]);
                offer.CompanyID = DBTools.ToInt32(reader["fk_company_id"]);
                offer.ContactID = DBTools.ToInt32(reader["fk_contact_id"]);
                offer.BusinessUnitID = DBTools.ToInt32(reader["fk_businessunit_id"]);
                offer.ProjectTypeID = DBTools.ToInt32(reader["fk_projecttype_id"]);
                offer.ResponsibleID = DBTools.ToInt32(reader["fk_responsible_id"]);
                offer.OfferDate = DBTools.ToDateTime(reader["offerdate"]);
                offer.Notice = DBTools.ToString(reader["notice"]);
                offer.OfferStatusID = DBTools.ToInt32(reader["fk_activitystatus_id"]);
                offer.Licencefee = DBTools.ToString(reader["licencefee"]);
                offer.Service = DBTools.ToString(reader["service"]);
                offer.Subscription = DBTools.ToString(reader["subscription"]);
                offer.Rating = DBTools.ToString(reader["rating"]);
                offer.Startdate = DBTools.ToDateTime(reader["startdate"]);
                offer.Enddate = DBTools.ToDateTime(reader["enddate"]);
                offer.Partner = DBTools.ToString(reader["partner"]);
                offer.OfferNr = DBTools.ToString(reader["offer_nr"]);
                offer.PartnerID = DBTools.ToInt32(reader["fk_partner_id"]);
                offer.Status = DBTools.ToInt32(reader["status"]);
                // Unlike Offer.Load, this copies path, created and modified as well as the joined
                // display names.
                offer.Path = DBTools.ToString(reader["path"]);
                offer.Prio = DBTools.ToInt32(reader["priority"]);
                offer.OfferTypeID = DBTools.ToInt32(reader["fk_offertype_id"]);
                offer.Modified = DBTools.ToDateTime(reader["modified"]);
                offer.Created = DBTools.ToDateTime(reader["created"]);
                offer.OwnerID = DBTools.ToInt32(reader["fk_owner_id"]);
                offer.BusinessUnit = DBTools.ToString(reader["unitname"]);
                offer.OfferType = DBTools.ToString(reader["typename"]);
                offer.ActivityStatus = DBTools.ToString(reader["statusname"]);
                offer.UserName = DBTools.ToString(reader["username"]);
                offer.ProjectType = DBTools.ToString(reader["projecttype"]);

                this.Add(offer);
            }
            reader.Close();
        }

        #endregion
    }
}
