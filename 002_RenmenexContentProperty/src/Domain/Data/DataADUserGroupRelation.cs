/*
 * Entity for table CONT_Data_ADUserGroupRelation. Within one client, a row ties a user id to a
 * group id and a parent group id, and also holds a free-text ADReference, a hide flag and audit
 * fields.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_ADUserGroupRelation")]
    public partial class DataADUserGroupRelation
    {
        [Key, Column("CONT_Data_ADUserGroupRelation_id")]
        public int CONT_Data_ADUserGroupRelation_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        /// <summary>
        /// The parent group id, the group id and the user id below are all non-nullable ints, so
        /// every row stores a number for each, and an unset one stays 0.
        /// </summary>
        [Column("fk_CONT_Data_ADGroup_id_Parent")]
        public int fk_CONT_Data_ADGroup_id_Parent { get; set; }

        [Column("fk_CONT_Data_ADGroup_id")]
        public int fk_CONT_Data_ADGroup_id { get; set; }

        [Column("fk_CONT_Data_ADUsers_id")]
        public int fk_CONT_Data_ADUsers_id { get; set; }

        /// <summary>
        /// ADReference is an unconstrained string that may be null; no attribute limits its length
        /// or content.
        /// </summary>
        [Column("ADReference")]
        public string ADReference { get; set; }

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
