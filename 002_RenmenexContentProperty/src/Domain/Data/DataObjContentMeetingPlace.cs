/*
 * Maps the UNDA_Data_ObjContent_MeetingPlace table to a data-only object whose properties carry
 * matching Column and XmlElement names, so the same instance serves the database mapping and
 * XmlSerializer. It links a DataObjContentProperties row to a UNDA_Base_ContentMeetingPlace id. It
 * also has the shared Hide flag, audit fields and an optional default-values id, but no lock flag.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_ObjContent_MeetingPlace")]
    public class DataObjContentMeetingPlace
    {
        [Column("UNDA_Data_ObjContent_MeetingPlace_id")]
        [XmlElement("UNDA_Data_ObjContent_MeetingPlace_id")]
        public int UNDA_Data_ObjContent_MeetingPlace_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        [XmlElement("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_ObjContent_Properties_id")]
        [XmlElement("fk_UNDA_Data_ObjContent_Properties_id")]
        public int fk_UNDA_Data_ObjContent_Properties_id { get; set; }

        /// <summary>
        /// A plain int, so an object created without it holds 0 here, not null.
        /// </summary>
        [Column("fk_UNDA_Base_ContentMeetingPlace_id")]
        [XmlElement("fk_UNDA_Base_ContentMeetingPlace_id")]
        public int fk_UNDA_Base_ContentMeetingPlace_id { get; set; }

        [Column("Hide")]
        [XmlElement("Hide")]
        public bool? Hide { get; set; }

        /// <summary>
        /// These four audit fields are all nullable and nothing in the class fills them; they stay
        /// null until the caller assigns them.
        /// </summary>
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
