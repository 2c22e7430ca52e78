/*
 * Maps one row of UNDA_Data_ObjContent_Responsible. Each property's Column and XmlElement
 * attributes give the same name, so the database and XML forms of a row use identical field names.
 * Its properties match DataObjContentPublisher apart from the identifier, and the two classes are
 * independent, so edits are not shared between them.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Responsible")]
    public class DataObjContentResponsible
    {
        [Column("UNDA_Data_ObjContent_Responsible_id")]
        [XmlElement("UNDA_Data_ObjContent_Responsible_id")]
        public int UNDA_Data_ObjContent_Responsible_id { get; set; }
        /// <summary>
        /// This is non-nullable. An instance created without setting it holds 0 here and in
        /// fk_UNDA_Data_ObjContent_Properties_id, and that 0 is what gets stored or serialized.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        [XmlElement("fk_CONT_Base_ContactLogin_Group_id")]
        public int? fk_CONT_Base_ContactLogin_Group_id { get; set; }
        [Column("fk_CONT_Data_Contact_id")]
        [XmlElement("fk_CONT_Data_Contact_id")]
        public int? fk_CONT_Data_Contact_id { get; set; }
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
