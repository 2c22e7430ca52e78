/*
 * Maps the UNDA_Data_ObjContent_Projects table to a data-only object; each property repeats its
 * name in a Column and an XmlElement attribute so the table and the XmlSerializer output share one
 * set of names. Its columns mirror DataObjContentDossiers, with a UNDA_Base_ContentProjects id in
 * place of the dossier one.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Projects")]
    public class DataObjContentProjects
    {
        /// <summary>
        /// A plain int like the client id and both references below, so none of them can be null on
        /// the object; unset ones read 0.
        /// </summary>
        [Column("UNDA_Data_ObjContent_Projects_id")]
        [XmlElement("UNDA_Data_ObjContent_Projects_id")]
        public int UNDA_Data_ObjContent_Projects_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }

        [Column("fk_UNDA_Base_ContentProjects_id")]
        [XmlElement("fk_UNDA_Base_ContentProjects_id")]
        public int fk_UNDA_Base_ContentProjects_id { get; set; }

        /// <summary>
        /// Nullable lock flag, so besides true and false it can be left null.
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

        [Column("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        [XmlElement("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        public int? fk_UNDA_Base_ContentProp_Detail_DefaultValues_id { get; set; }

    }
}
