/*
 * Maps the UNDA_Data_ObjContent_Dossiers table to a data-only object, with Column and XmlElement
 * attributes repeating each property name so database columns and XmlSerializer elements match.
 * Unlike the appointment and author classes, it references a UNDA_Base_ContentDossiers id instead
 * of group and contact ids. It also adds a lock flag and an optional default-values reference.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Dossiers")]
    public class DataObjContentDossiers
    {
        [Column("UNDA_Data_ObjContent_Dossiers_id")]
        [XmlElement("UNDA_Data_ObjContent_Dossiers_id")]
        public int UNDA_Data_ObjContent_Dossiers_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }

        /// <summary>
        /// A plain int, so the object always carries a value here; a new one holds 0 until it is
        /// set.
        /// </summary>
        [Column("fk_UNDA_Base_ContentDossiers_id")]
        [XmlElement("fk_UNDA_Base_ContentDossiers_id")]
        public int fk_UNDA_Base_ContentDossiers_id { get; set; }

        /// <summary>
        /// Nullable like Hide, so null is a third state besides true and false.
        /// </summary>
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

        /// <summary>
        /// Nullable, so a row can exist without a default-values reference.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        [XmlElement("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        public int? fk_UNDA_Base_ContentProp_Detail_DefaultValues_id { get; set; }

    }
}
