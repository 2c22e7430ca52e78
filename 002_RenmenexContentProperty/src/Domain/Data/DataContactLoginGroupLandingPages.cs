/*
 * Entity for table UNDA_Data_ContactLogin_Group_LandingPages. For one client, it ties a group id
 * to an object id named for the web, with an Active flag, a hide flag and audit fields.
 * DataContactLoginGroupLandingPagesLang holds a column named after this entity's key.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("UNDA_Data_ContactLogin_Group_LandingPages")]
    public partial class DataContactLoginGroupLandingPages
    {
        [Key, Column("UNDA_Data_ContactLogin_Group_LandingPages_id")]
        public int UNDA_Data_ContactLogin_Group_LandingPages_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public int fk_CONT_Base_ContactLogin_Group_id { get; set; }

        /// <summary>
        /// This is a required int, so an unset value is 0, not null, and nothing here checks that
        /// it refers to an existing object.
        /// </summary>
        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }

        /// <summary>
        /// Active is a nullable bool, separate from Hide, so both flags can be set independently
        /// and either can be null.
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
