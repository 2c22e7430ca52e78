/*
 * Entity for table UNDA_Data_Obj_AccessRights, mapped to columns and to XML elements of identical
 * names through paired [Column] and [XmlElement] attributes. Each row pairs an access id with a
 * rights code id, plus a hide flag and audit fields. Nothing here limits how many rows share one
 * access id.
 */
using System;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("UNDA_Data_Obj_AccessRights")]
    public partial class DataObjAccessRights
    {
        /// <summary>
        /// As in DataObjAccess, this id carries no [Key] attribute, only column and XML element
        /// names.
        /// </summary>
        [Column("UNDA_Data_Obj_AccessRights_id")]
        [XmlElement("UNDA_Data_Obj_AccessRights_id")]
        public int UNDA_Data_Obj_AccessRights_id { get; set; }

        /// <summary>
        /// Both the access id and the rights code id are required ints, so an unset one is stored
        /// and serialized as 0 rather than omitted.
        /// </summary>
        [Column("fk_UNDA_Data_Obj_Access_id")]
        [XmlElement("fk_UNDA_Data_Obj_Access_id")]
        public int fk_UNDA_Data_Obj_Access_id { get; set; }

        [Column("fk_UNDA_Code_Rights_id")]
        [XmlElement("fk_UNDA_Code_Rights_id")]
        public int fk_UNDA_Code_Rights_id { get; set; }

        [Column("Hide")]
        [XmlElement("Hide")]
        public Nullable<bool> Hide { get; set; }

        [Column("Date_Created")]
        [XmlElement("Date_Created")]
        public Nullable<DateTime> Date_Created { get; set; }

        [Column("UserID_Created")]
        [XmlElement("UserID_Created")]
        public Nullable<int> UserID_Created { get; set; }

        [Column("Date_Modified")]
        [XmlElement("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        [Column("UserID_Modified")]
        [XmlElement("UserID_Modified")]
        public Nullable<int> UserID_Modified { get; set; }
    }
}
