/*
 * Entity for table CONT_Data_ContactLogin_Group, placing a contact login in a group for one
 * client. Besides the login and group ids, it stores a required
 * fk_CONT_Data_ADUserGroupRelation_id, an isLeader flag, a position, an Active flag and the usual
 * hide and audit fields.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_ContactLogin_Group")]
    public partial class DataContactLoginGroup
    {
        [Key, Column("CONT_Data_ContactLogin_Group_id")]
        public int CONT_Data_ContactLogin_Group_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        /// <summary>
        /// The three link ids are non-nullable ints, so a row holds a value for each, and a new
        /// object left unset writes 0 for any it lacks.
        /// </summary>
        [Column("fk_CONT_Data_ContactLogin_id")]
        public int fk_CONT_Data_ContactLogin_id { get; set; }

        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public int fk_CONT_Base_ContactLogin_Group_id { get; set; }

        [Column("fk_CONT_Data_ADUserGroupRelation_id")]
        public int fk_CONT_Data_ADUserGroupRelation_id { get; set; }

        /// <summary>
        /// isLeader and Position are nullable, so a membership can have no leader flag and no
        /// position at all.
        /// </summary>
        [Column("isLeader")]
        public Nullable<bool> isLeader { get; set; }

        [Column("Position")]
        public Nullable<int> Position { get; set; }

        /// <summary>
        /// Active and Hide are separate nullable flags, and each can be true, false or null
        /// independently of the other.
        /// </summary>
        [Column("Active")]
        public Nullable<bool> Active { get; set; }
    
        [Column("Hide")]
        public Nullable<bool> Hide { get; set; }

        [Column("Date_Created")]
        public Nullable<DateTime> Date_Created { get; set; }

        [Column("UserID_Created")]
        public Nullable<int> UserID_Created { get; set; }

        [Column("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public Nullable<int> UserID_Modified { get; set; }
    }
}
