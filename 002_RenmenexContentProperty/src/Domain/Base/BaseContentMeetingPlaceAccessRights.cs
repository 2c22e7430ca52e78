/*
 * Maps one row of UNDA_Base_ContentMeetingPlace_AccessRights, which attaches one rights code to
 * one meeting-place access row and carries hide and audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentMeetingPlace_AccessRights")]
    public class BaseContentMeetingPlaceAccessRights
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentMeetingPlace_AccessRights_id")]
        public int UNDA_Base_ContentMeetingPlace_AccessRights_id { get; set; }

        /// <summary>
        /// Holds the access row's id. BaseContentMeetingPlaceAccess exposes that key as the
        /// property UNDA_Base_ContentTags_Access_id, not as a property with a matching name.
        /// </summary>
        [Column("fk_UNDA_Base_ContentMeetingPlace_Access_id")]
        public int fk_UNDA_Base_ContentMeetingPlace_Access_id { get; set; }

        /// <summary>
        /// One rights code per row, so several rights for one access entry mean several rows.
        /// </summary>
        [Column("fk_UNDA_Code_Rights_id")]
        public int fk_UNDA_Code_Rights_id { get; set; }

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
