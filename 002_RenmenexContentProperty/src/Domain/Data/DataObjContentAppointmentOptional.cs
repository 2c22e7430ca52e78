/*
 * Holds one row of the UNDA_Data_ObjContent_AppointmentOptional table as a data-only object, with
 * the same columns and types as DataObjContentAppointmentInvited. Table and Column attributes tie
 * it to the database, and XmlElement attributes give XmlSerializer the same names for its
 * elements. Each property repeats its name in both attributes, so renaming a column means changing
 * the name in three places to keep both mappings aligned.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_AppointmentOptional")]
    public class DataObjContentAppointmentOptional
    {
        [Column("UNDA_Data_ObjContent_AppointmentOptional_id")]
        [XmlElement("UNDA_Data_ObjContent_AppointmentOptional_id")]
        public int UNDA_Data_ObjContent_AppointmentOptional_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Points at a DataObjContentProperties row by its UNDA_Data_ObjContent_Properties_id; a
        /// plain int, so unset means 0 rather than null.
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
