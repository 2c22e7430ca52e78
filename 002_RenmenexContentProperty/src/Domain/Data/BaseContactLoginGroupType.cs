/*
 * Maps a contact login group type to CONT_Base_ContactLogin_Group_Type, tied to a client by
 * fk_CORE_Base_Client_id. Unlike the code classes, it has no AutoIncrement marker, spells UserID
 * with an uppercase D, and keeps a required Active flag beside a nullable Hide.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Data
{

    [Table("CONT_Base_ContactLogin_Group_Type")]
    public class BaseContactLoginGroupType
    {
        [Key]
        [Column("CONT_Base_ContactLogin_Group_Type_id")]
        public int CONT_Base_ContactLogin_Group_Type_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Nullable, so a type can leave Hierarchical unset.
        /// </summary>
        [Column("Hierarchical")]
        public bool? Hierarchical { get; set; }

        [Column("Active")]
        public bool Active { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }

        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }

    }
}
