/*
 * Entity for table CONT_Data_ContactLogin_Group_ADGroup: a link row joining a group id to an
 * ADGroup id within one client, with a hide flag and audit fields. The class holds only ids, flags
 * and audit values.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_ContactLogin_Group_ADGroup")]
    public partial class DataContactLoginGroupADGroup
    {
        [Key, Column("CONT_Data_ContactLogin_Group_ADGroup_id")]
        public int CONT_Data_ContactLogin_Group_ADGroup_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        /// <summary>
        /// Both ids are required ints with no navigation property, so any join to other tables is
        /// done by comparing these values. An unset id is 0, not null.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public int fk_CONT_Base_ContactLogin_Group_id { get; set; }

        [Column("fk_CONT_Data_ADGroup_id")]
        public int fk_CONT_Data_ADGroup_id { get; set; }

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
