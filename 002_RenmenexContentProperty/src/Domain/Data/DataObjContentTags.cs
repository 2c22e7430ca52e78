/*
 * Maps one row of UNDA_Data_ObjContent_Tags, with each property named for both the database column
 * and the XML element. Like the other ObjContent classes, it carries a client id, the properties
 * id, and created and modified date and user fields. It adds fk_UNDA_Base_ContentTags_id and a
 * default values id.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Tags")]
    public class DataObjContentTags
    {
        [Column("UNDA_Data_ObjContent_Tags_id")]
        [XmlElement("UNDA_Data_ObjContent_Tags_id")]
        public int UNDA_Data_ObjContent_Tags_id { get; set; }
        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }
        [Column("fk_UNDA_Base_ContentTags_id")]
        [XmlElement("fk_UNDA_Base_ContentTags_id")]
        public int fk_UNDA_Base_ContentTags_id { get; set; }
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
        /// <summary>
        /// This is nullable, unlike fk_UNDA_Base_ContentTags_id above, so a row can exist without
        /// this value and a new instance leaves it null rather than 0.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        [XmlElement("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        public int? fk_UNDA_Base_ContentProp_Detail_DefaultValues_id { get; set; }
    }
}
