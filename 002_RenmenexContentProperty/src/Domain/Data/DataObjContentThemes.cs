/*
 * Maps one row of UNDA_Data_ObjContent_Themes for database and XML use, with matching Column and
 * XmlElement names on every property. It has the same layout as DataObjContentTags plus an IsLock
 * flag, and it holds fk_UNDA_Base_ContentThemes_id in place of the tag id.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Themes")]
    public class DataObjContentThemes
    {
        [Column("UNDA_Data_ObjContent_Themes_id")]
        [XmlElement("UNDA_Data_ObjContent_Themes_id")]
        public int UNDA_Data_ObjContent_Themes_id { get; set; }
        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }
        /// <summary>
        /// This is non-nullable, so an unset instance carries 0 here.
        /// </summary>
        [Column("fk_UNDA_Base_ContentThemes_id")]
        [XmlElement("fk_UNDA_Base_ContentThemes_id")]
        public int fk_UNDA_Base_ContentThemes_id { get; set; }
        /// <summary>
        /// This is a nullable bool with three states: true, false, and null when the column holds
        /// no value. Code reading it has to decide how null is treated.
        /// </summary>
        [Column("IsLock")]
        [XmlElement("IsLock")]
        public bool? IsLock { get; set; }
        [Column("Hide")]
        [XmlElement("Hide")]
        public bool? Hide { get; set; }
        [Column("Date_Created")]
        [XmlElement("Date_Created")]
        public System.DateTime? Date_Created { get; set; }
        [Column("UserID_Created")]
        [XmlElement("UserID_Created")]
        public int? UserID_Created { get; set; }
        [Column("Date_Modified")]
        [XmlElement("Date_Modified")]
        public System.DateTime? Date_Modified { get; set; }
        [Column("UserID_Modified")]
        [XmlElement("UserID_Modified")]
        public int? UserID_Modified { get; set; }
        [Column("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        [XmlElement("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        public int? fk_UNDA_Base_ContentProp_Detail_DefaultValues_id { get; set; }
    }
}
