/*
 * Maps one row of UNDA_Base_ContentMeetingPlace, a record scoped to a client and a web object,
 * with active, public and hide flags and audit fields. The Lang and Access classes refer to it
 * through a column named after its key.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentMeetingPlace")]
    public class BaseContentMeetingPlace
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentMeetingPlace_id")]
        public int UNDA_Base_ContentMeetingPlace_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }

        [Column("Active")]
        public bool? Active { get; set; }

        /// <summary>
        /// All three flags are nullable bools, so readers meet null as well as true and false.
        /// </summary>
        [Column("isPublic")]
        public bool? isPublic { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created
        { get; set; }

        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        public DateTime? Date_Modified
        { get; set; }

        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }
        #endregion
    }
}
