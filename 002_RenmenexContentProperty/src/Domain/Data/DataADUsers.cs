/*
 * Entity for table CONT_Data_ADUsers: one client-scoped user row tied to a domain id, holding
 * account, naming and mail strings, a hide flag and audit fields. Every property is bound by
 * [Column] to a column of the same spelling. A C# name can therefore change without touching the
 * schema, as long as the attribute string is kept.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_ADUsers")]
    public partial class DataADUsers
    {
        [Key, Column("CONT_Data_ADUsers_id")]
        public int CONT_Data_ADUsers_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        [Column("fk_CONT_Data_ADDomain_id")]
        public int fk_CONT_Data_ADDomain_id { get; set; }

        [Column("sAMAccountName")]
        public string sAMAccountName { get; set; }

        [Column("distinguishedName")]
        public string distinguishedName { get; set; }

        [Column("objectCategory")]
        public string objectCategory { get; set; }

        [Column("email")]
        public string email { get; set; }

        /// <summary>
        /// Property and column are both spelled giveName. The attribute string, not the property
        /// name, decides which column is read.
        /// </summary>
        [Column("giveName")]
        public string giveName { get; set; }

        [Column("sn")]
        public string sn { get; set; }

        [Column("mailNickname")]
        public string mailNickname { get; set; }

        [Column("name")]
        public string name { get; set; }

        /// <summary>
        /// Hide is a nullable bool, so a row can hold null as a third state besides true and false,
        /// and code testing it must handle null.
        /// </summary>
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
