/*
 * Entity for table CONT_Data_ContactLogin_ADUser, pairing a contact login id with an
 * fk_CONT_Data_ADUsers_id value within one client, plus a hide flag and audit fields.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_ContactLogin_ADUser")]
    public partial class DataContactLoginADUser
    {
        [Key, Column("CONT_Data_ContactLogin_ADUser_id")]
        public int CONT_Data_ContactLogin_ADUser_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        /// <summary>
        /// Both ids here are nullable, so a row can hold one side with the other null. This differs
        /// from the required int link ids in the other relation entities.
        /// </summary>
        [Column("fk_CONT_Data_ContactLogin_id")]
        public Nullable<int> fk_CONT_Data_ContactLogin_id { get; set; }

        [Column("fk_CONT_Data_ADUsers_id")]
        public Nullable<int> fk_CONT_Data_ADUsers_id { get; set; }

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
