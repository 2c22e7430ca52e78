/*
 * Holds one row of the UNDA_Data_ObjContent_AppointmentInvited table as a plain object with no
 * behaviour. The Table and Column attributes bind it to the database schema, and the XmlElement
 * attributes let XmlSerializer write and read the same object. Every property uses its own name as
 * both column and element name, so renaming one changes the table mapping and the XML shape
 * together.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_AppointmentInvited")]
    public class DataObjContentAppointmentInvited
    {
        /// <summary>
        /// Non-nullable, so a new object reads 0 here until a value is assigned.
        /// </summary>
        [Column("UNDA_Data_ObjContent_AppointmentInvited_id")]
        [XmlElement("UNDA_Data_ObjContent_AppointmentInvited_id")]
        public int UNDA_Data_ObjContent_AppointmentInvited_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Holds the UNDA_Data_ObjContent_Properties_id of a DataObjContentProperties row; as a
        /// plain int it is 0, not null, when unset.
        /// </summary>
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

    }
}
