/*
 * Entity for table CONT_Data_AddressList_ContactLogin: a link row pairing an address list id with
 * a contact login id inside one client, plus a hide flag and audit fields.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_AddressList_ContactLogin")]
    public partial class DataAddressListContactLogin
    {
        [Key, Column("CONT_Data_AddressList_ContactLogin_id")]
        public int CONT_Data_AddressList_ContactLogin_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        /// <summary>
        /// Both link ids are required ints. With no navigation properties, any join to the list or
        /// login rows is done in queries by comparing these values.
        /// </summary>
        [Column("fk_CONT_Base_AddressList_id")]
        public int fk_CONT_Base_AddressList_id { get; set; }

        [Column("fk_CONT_Data_ContactLogin_id")]
        public int fk_CONT_Data_ContactLogin_id { get; set; }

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
