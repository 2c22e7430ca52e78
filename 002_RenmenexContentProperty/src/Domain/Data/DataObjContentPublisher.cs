/*
 * Maps one row of UNDA_Data_ObjContent_Publisher, giving every property a Column attribute and a
 * matching XmlElement attribute. Apart from the identifier, its properties match
 * DataObjContentResponsible one for one. Nothing in the code ties the two classes together, so a
 * change to one is not picked up by the other.
 */
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Publisher")]
    public class DataObjContentPublisher
    {
        [Column("UNDA_Data_ObjContent_Publisher_id")]
        [XmlElement("UNDA_Data_ObjContent_Publisher_id")]
        public int UNDA_Data_ObjContent_Publisher_id { get; set; }
        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }
        /// <summary>
        /// This and fk_CONT_Data_Contact_id below are nullable, while the client and properties ids
        /// are not. A row can therefore hold a group, a contact, both or neither, with null rather
        /// than 0 for the absent one.
        /// </summary>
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
