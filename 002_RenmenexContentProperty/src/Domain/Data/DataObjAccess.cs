/*
 * Entity for table UNDA_Data_Obj_Access that is also shaped for XmlSerializer. Each property
 * carries both [Column] and [XmlElement] with the same string, so the database column and the XML
 * element share one name that is independent of the C# name. A row ties an object id to an
 * optional group, contact or role id, with a lock flag, a hide flag and audit fields.
 * DataObjAccessRights holds a column named after this id.
 */
using System;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
   
    [Table("UNDA_Data_Obj_Access")]
    public partial class DataObjAccess
    {
        /// <summary>
        /// This id has no [Key] attribute; only its column and XML element names are declared.
        /// </summary>
        [Column("UNDA_Data_Obj_Access_id")]
        [XmlElement("UNDA_Data_Obj_Access_id")]
        public int UNDA_Data_Obj_Access_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id")]
        [XmlElement("fk_UNDA_Data_Obj_id")]
        public int fk_UNDA_Data_Obj_id { get; set; }

        /// <summary>
        /// The group, contact and role ids are each nullable, so one row can name any combination
        /// of them, including none.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        [XmlElement("fk_CONT_Base_ContactLogin_Group_id")]
        public Nullable<int> fk_CONT_Base_ContactLogin_Group_id { get; set; }

        [Column("fk_CONT_Data_Contact_id")]
        [XmlElement("fk_CONT_Data_Contact_id")]
        public Nullable<int> fk_CONT_Data_Contact_id { get; set; }

        [Column("fk_UNDA_Base_ContactLoginRole_id")]
        [XmlElement("fk_UNDA_Base_ContactLoginRole_id")]
        public Nullable<int> fk_UNDA_Base_ContactLoginRole_id { get; set; }

        /// <summary>
        /// IsLock and Hide are both nullable, so each can be true, false or null. The attributes
        /// attach no default to either.
        /// </summary>
        [Column("IsLock")]
        [XmlElement("IsLock")]
        public Nullable<bool> IsLock { get; set; }

        [Column("Hide")]
        [XmlElement("Hide")]
        public Nullable<bool> Hide { get; set; }

        [Column("Date_Created")]
        [XmlElement("Date_Created")]
        public Nullable<DateTime> Date_Created { get; set; }

        [Column("UserID_Created")]
        [XmlElement("UserID_Created")]
        public Nullable<int> UserID_Created { get; set; }

        [Column("Date_Modified")]
        [XmlElement("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        [Column("UserID_Modified")]
        [XmlElement("UserID_Modified")]
        public Nullable<int> UserID_Modified { get; set; }
    }
}
