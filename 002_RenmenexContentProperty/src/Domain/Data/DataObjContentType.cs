/*
 * Maps one row of UNDA_Data_ObjContent_Type, naming each property both as a database column and as
 * an XML element. Its layout matches DataObjContentThemes field for field, including IsLock and
 * the default values id, with fk_UNDA_Base_ContentType_id in place of the theme id.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Type")]
    public class DataObjContentType
    {
        [Column("UNDA_Data_ObjContent_Type_id")]
        [XmlElement("UNDA_Data_ObjContent_Type_id")]
        public int UNDA_Data_ObjContent_Type_id { get; set; }
        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }
        [Column("fk_UNDA_Base_ContentType_id")]
        [XmlElement("fk_UNDA_Base_ContentType_id")]
        public int fk_UNDA_Base_ContentType_id { get; set; }
        [Column("IsLock")]
        [XmlElement("IsLock")]
        public bool? IsLock { get; set; }
        /// <summary>
        /// Hide and IsLock are both nullable bools. A check such as Hide == true treats null the
        /// same as false, while Hide != false treats null the same as true.
        /// </summary>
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
        /// This is nullable, so null stays distinct from 0 and a row with no value here reads back
        /// as null.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        [XmlElement("fk_UNDA_Base_ContentProp_Detail_DefaultValues_id")]
        public int? fk_UNDA_Base_ContentProp_Detail_DefaultValues_id { get; set; }
    }
}
