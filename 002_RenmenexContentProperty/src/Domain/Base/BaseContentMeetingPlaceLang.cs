/*
 * Maps one row of UNDA_Base_ContentMeetingPlace_Lang, which holds a meeting place's text in one
 * language and stores that meeting place's key.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentMeetingPlace_Lang")]
    public class BaseContentMeetingPlaceLang
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentMeetingPlace_Lang_id")]
        public int UNDA_Base_ContentMeetingPlace_Lang_id { get; set; }

        /// <summary>
        /// Both ids are non-nullable ints, so a new instance holds 0 in each until they are set.
        /// </summary>
        [Column("fk_UNDA_Base_ContentMeetingPlace_id")]
        public int fk_UNDA_Base_ContentMeetingPlace_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// The text column is also named MeetingPlace. It is a string and stays null until
        /// assigned.
        /// </summary>
        [Column("MeetingPlace")]
        public string MeetingPlace { get; set; }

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
