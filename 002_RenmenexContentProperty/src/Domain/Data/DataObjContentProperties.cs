/*
 * Maps the UNDA_Data_ObjContent_Properties table, the row that the Author, Appointment, Dossiers,
 * MeetingPlace, Origin and Projects classes point at through
 * fk_UNDA_Data_ObjContent_Properties_id. It is data only: Column and XmlElement attributes repeat
 * each property name, so the database mapping and XmlSerializer use identical names. Apart from
 * the id and client id, every value type here is nullable and FreeMeetingPlace is a reference, so
 * a freshly created object holds null in all of them.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_Properties")]
    public class DataObjContentProperties
    {
        /// <summary>
        /// The value the other ObjContent tables store in their
        /// fk_UNDA_Data_ObjContent_Properties_id column; non-nullable, so 0 until assigned.
        /// </summary>
        [Column("UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("UNDA_Data_ObjContent_Properties_id")]
        public int UNDA_Data_ObjContent_Properties_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id")]
        [XmlElement("fk_UNDA_Data_Obj_id")]
        public int? fk_UNDA_Data_Obj_id { get; set; }

        [Column("fk_MEDIA_Data_Files_id")]
        [XmlElement("fk_MEDIA_Data_Files_id")]
        public int? fk_MEDIA_Data_Files_id { get; set; }

        [Column("fk_MEDIA_Data_Images_id")]
        [XmlElement("fk_MEDIA_Data_Images_id")]
        public int? fk_MEDIA_Data_Images_id { get; set; }

        [Column("fk_UNDA_Code_ContentStatus_id")]
        [XmlElement("fk_UNDA_Code_ContentStatus_id")]
        public int? fk_UNDA_Code_ContentStatus_id { get; set; }

        [Column("fk_UNDA_Code_EditorContentStatus_id")]
        [XmlElement("fk_UNDA_Code_EditorContentStatus_id")]
        public int? fk_UNDA_Code_EditorContentStatus_id { get; set; }

        [Column("fk_UNDA_Code_ContentClassification_id")]
        [XmlElement("fk_UNDA_Code_ContentClassification_id")]
        public int? fk_UNDA_Code_ContentClassification_id { get; set; }

        [Column("fk_UNDA_Code_ContentPriority_id")]
        [XmlElement("fk_UNDA_Code_ContentPriority_id")]
        public int? fk_UNDA_Code_ContentPriority_id { get; set; }

        [Column("isSelectionDefinition")]
        [XmlElement("isSelectionDefinition")]
        public bool? isSelectionDefinition { get; set; }

        /// <summary>
        /// Separate from the Date_Created/Date_Modified audit pair at the end of the class; nothing
        /// here links the two sets, so updating one leaves the other unchanged.
        /// </summary>
        [Column("Date_PropCreate")]
        [XmlElement("Date_PropCreate")]
        public DateTime? Date_PropCreate { get; set; }

        [Column("Date_PropLastModify")]
        [XmlElement("Date_PropLastModify")]
        public DateTime? Date_PropLastModify { get; set; }

        /// <summary>
        /// A second last-modify value held independently of Date_PropLastModify; the class neither
        /// copies nor compares them.
        /// </summary>
        [Column("Date_PropLastModify_Display")]
        [XmlElement("Date_PropLastModify_Display")]
        public DateTime? Date_PropLastModify_Display { get; set; }

        [Column("Date_Content")]
        [XmlElement("Date_Content")]
        public DateTime? Date_Content { get; set; }

        /// <summary>
        /// Nothing in the class compares ValidFrom with ValidTo, so an object can hold an end
        /// earlier than its start; the same goes for the appointment and to-do pairs below.
        /// </summary>
        [Column("Date_ValidFrom")]
        [XmlElement("Date_ValidFrom")]
        public DateTime? Date_ValidFrom { get; set; }

        [Column("Date_ValidTo")]
        [XmlElement("Date_ValidTo")]
        public DateTime? Date_ValidTo { get; set; }

        [Column("Date_AppointmentFrom")]
        [XmlElement("Date_AppointmentFrom")]
        public DateTime? Date_AppointmentFrom { get; set; }

        [Column("Date_AppointmentTo")]
        [XmlElement("Date_AppointmentTo")]
        public DateTime? Date_AppointmentTo { get; set; }

        [Column("fk_UNDA_Code_ContentAppointmentType_Id")]
        [XmlElement("fk_UNDA_Code_ContentAppointmentType_Id")]
        public int? fk_UNDA_Code_ContentAppointmentType_Id { get; set; }

        [Column("fk_UNDA_Code_ContentAppointmentInvitationType_Id")]
        [XmlElement("fk_UNDA_Code_ContentAppointmentInvitationType_Id")]
        public int? fk_UNDA_Code_ContentAppointmentInvitationType_Id { get; set; }

        /// <summary>
        /// The only reference-type property, so it is null when unset rather than an empty string.
        /// </summary>
        [Column("FreeMeetingPlace")]
        [XmlElement("FreeMeetingPlace")]
        public string FreeMeetingPlace { get; set; }

        [Column("Date_ToDo_Begin")]
        [XmlElement("Date_ToDo_Begin")]
        public DateTime? Date_ToDo_Begin { get; set; }

        [Column("Date_ToDo_End")]
        [XmlElement("Date_ToDo_End")]
        public DateTime? Date_ToDo_End { get; set; }

        /// <summary>
        /// The closed switch, its date and UserId_Closed are independent nullable values; the class
        /// does not set the date or user when the switch changes.
        /// </summary>
        [Column("Switch_ToDoClosed")]
        [XmlElement("Switch_ToDoClosed")]
        public bool? Switch_ToDoClosed { get; set; }

        [Column("Date_ToDo_Closed")]
        [XmlElement("Date_ToDo_Closed")]
        public DateTime? Date_ToDo_Closed { get; set; }

        /// <summary>
        /// Spelled UserId, not UserID as in the audit columns; XML element names are
        /// case-sensitive, so the exact string matters when reading serialized data.
        /// </summary>
        [Column("UserId_Closed")]
        [XmlElement("UserId_Closed")]
        public int? UserId_Closed { get; set; }

        /// <summary>
        /// As with the to-do close fields, SwitchDelete and Date_Delete are not kept in step by
        /// this class.
        /// </summary>
        [Column("SwitchDelete")]
        [XmlElement("SwitchDelete")]
        public bool? SwitchDelete { get; set; }

        [Column("Date_Delete")]
        [XmlElement("Date_Delete")]
        public DateTime? Date_Delete { get; set; }

        [Column("SwitchArchive")]
        [XmlElement("SwitchArchive")]
        public bool? SwitchArchive { get; set; }

        /// <summary>
        /// An ordinary nullable column here; nothing in the class increments it.
        /// </summary>
        [Column("Version")]
        [XmlElement("Version")]
        public int? Version { get; set; }

        [Column("fk_CONT_Data_ContactLogin_id_Author")]
        [XmlElement("fk_CONT_Data_ContactLogin_id_Author")]
        public int? fk_CONT_Data_ContactLogin_id_Author { get; set; }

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
        /// Declared after the audit fields and, like them, left null until a caller sets it.
        /// </summary>
        [Column("Date_FirstPublish")]
        [XmlElement("Date_FirstPublish")]
        public DateTime? Date_FirstPublish { get; set; }

    }
}
