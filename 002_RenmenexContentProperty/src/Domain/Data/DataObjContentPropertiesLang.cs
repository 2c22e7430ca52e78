/*
 * Maps one row of UNDA_Data_ObjContent_Properties_Lang to an object that can also be written to
 * and read from XML. Each property carries a Column attribute for its database name and an
 * XmlElement attribute for its element name, and both attributes give the same string. Because the
 * names are given explicitly, renaming a C# property changes neither the column it binds to nor
 * the XML element it produces.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Properties_Lang")]
    public class DataObjContentPropertiesLang
    {
        /// <summary>
        /// Unlike DataContactLogin, this identifier carries no Key attribute, so nothing on this
        /// class itself marks it as the primary key.
        /// </summary>
        [Column("UNDA_Data_ObjContent_Properties_Lang_id")]
        [XmlElement("UNDA_Data_ObjContent_Properties_Lang_id")]
        public int UNDA_Data_ObjContent_Properties_Lang_id { get; set; }
        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }
        [Column("fk_CORE_Code_Language_id")]
        [XmlElement("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }
        [Column("ContentName")]
        [XmlElement("ContentName")]
        public string ContentName { get; set; }
        [Column("ContentTitle")]
        [XmlElement("ContentTitle")]
        public string ContentTitle { get; set; }
        [Column("ContentIntroduction")]
        [XmlElement("ContentIntroduction")]
        public string ContentIntroduction { get; set; }
        /// <summary>
        /// This is nullable, so a text row can exist with no value in this column.
        /// </summary>
        [Column("fk_UNDA_Data_Image_id_Introduction")]
        [XmlElement("fk_UNDA_Data_Image_id_Introduction")]
        public int? fk_UNDA_Data_Image_id_Introduction { get; set; }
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
    }
}
