/*
 * Maps the UNDA_Data_ObjContent_Origin table to a data-only object, with Column and XmlElement
 * attributes repeating each property name so the database columns and XmlSerializer elements
 * match. It combines the two shapes seen elsewhere: a base-table reference as in the dossier and
 * project classes, plus login-group and contact-login references as in the appointment and author
 * classes.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Origin")]
    public class DataObjContentOrigin
    {
        [Column("UNDA_Data_ObjContent_Origin_id")]
        [XmlElement("UNDA_Data_ObjContent_Origin_id")]
        public int UNDA_Data_ObjContent_Origin_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }

        /// <summary>
        /// Nullable here, whereas the dossier, project and meeting-place classes declare their
        /// base-table id as a plain int; an Origin object can therefore hold no base-table id at
        /// all.
        /// </summary>
        [Column("fk_UNDA_Base_ContentOrigin_id")]
        [XmlElement("fk_UNDA_Base_ContentOrigin_id")]
        public int? fk_UNDA_Base_ContentOrigin_id { get; set; }

        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        [XmlElement("fk_CONT_Base_ContactLogin_Group_id")]
        public int? fk_CONT_Base_ContactLogin_Group_id { get; set; }

        /// <summary>
        /// This is fk_CONT_Data_ContactLogin_id, a different column from the
        /// fk_CONT_Data_Contact_id used by the appointment and author classes, so values from one
        /// must not be assumed to fit the other.
        /// </summary>
        [Column("fk_CONT_Data_ContactLogin_id")]
        [XmlElement("fk_CONT_Data_ContactLogin_id")]
        public int? fk_CONT_Data_ContactLogin_id { get; set; }

        [Column("IsLock")]
        [XmlElement("IsLock")]
        public bool? IsLock { get; set; }

        [Column("Hide")]
        [XmlElement("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        [XmlElement("Date_Created")]
        public DateTime? Date_Created { get; set; }

        [Column("UserID_Created")]
        [XmlElement("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        [XmlElement("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        [Column("UserID_Modified")]
        [XmlElement("UserID_Modified")]
        public int? UserID_Modified { get; set; }

        [Column("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        [XmlElement("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        public int? fk_UNDA_Base_ContentProp_Detail_DefaultValues_id { get; set; }

    }
}
