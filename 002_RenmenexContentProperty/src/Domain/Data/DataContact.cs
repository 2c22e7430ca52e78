/*
 * Entity for table CONT_Data_Contact, the widest record here. It holds a client-scoped contact
 * with optional status, language and salutation code ids, name parts, a birthday, a title and an
 * internal flag. It also stores two external reference strings, a portrait file name, an optional
 * image id for an electronic signature, a version number, and hide and audit fields, each tied to
 * its column by [Column].
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_Contact")]
    public partial class DataContact
    {
        [Key, Column("CONT_Data_Contact_id")]
        public int CONT_Data_Contact_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        /// <summary>
        /// The status, language and salutation ids are nullable, so a contact can exist without any
        /// of them, and null is stored rather than 0.
        /// </summary>
        [Column("fk_CONT_Code_ContactStatus_id")]
        public Nullable<int> fk_CONT_Code_ContactStatus_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public Nullable<int> fk_CORE_Code_Language_id { get; set; }

        [Column("fk_CONT_Code_Salutation_id")]
        public Nullable<int> fk_CONT_Code_Salutation_id { get; set; }

        [Column("Name")]
        public string Name { get; set; }

        [Column("Firstname")]
        public string Firstname { get; set; }

        [Column("Shortname")]
        public string Shortname { get; set; }

        /// <summary>
        /// The birthday is a nullable DateTime, so a missing date is null rather than
        /// DateTime.MinValue.
        /// </summary>
        [Column("Birthday")]
        public Nullable<DateTime> Birthday { get; set; }

        [Column("Title")]
        public string Title { get; set; }

        [Column("Internal")]
        public Nullable<bool> Internal { get; set; }

        [Column("ExtReference_1")]
        public string ExtReference_1 { get; set; }

        [Column("ExtReference_2")]
        public string ExtReference_2 { get; set; }

        [Column("ImagePortraitName")]
        public string ImagePortraitName { get; set; }

        [Column("fk_MEDIA_Data_Images_id_ElectronicSignature")]
        public Nullable<int> fk_MEDIA_Data_Images_id_ElectronicSignature { get; set; }

        /// <summary>
        /// Version is an ordinary nullable int. It carries no [ConcurrencyCheck] or [Timestamp]
        /// attribute, so the annotations give it no concurrency role.
        /// </summary>
        [Column("Version")]
        public Nullable<int> Version { get; set; }

        [Column("Hide")]
        public Nullable<bool> Hide { get; set; }

        /// <summary>
        /// The created and modified dates and user ids are plain settable properties, and nothing
        /// in this class fills them.
        /// </summary>
        [Column("Date_Created")]
        public Nullable<DateTime> Date_Created { get; set; }

        [Column("UserID_Created")]
        public Nullable<int> UserID_Created { get; set; }

        [Column("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public Nullable<int> UserID_Modified { get; set; }
    }
}
