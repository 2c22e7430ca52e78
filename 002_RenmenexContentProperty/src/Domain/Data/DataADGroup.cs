/*
 * Entity for table CONT_Data_ADGroup, bound by [Table] and per-property [Column] names. Each row
 * belongs to a client and carries a required fk_CONT_Data_ADDomain_id, along with several string
 * descriptors of the group and the hide and audit fields.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_ADGroup")]
    public partial class DataADGroup
    {
        [Key, Column("CONT_Data_ADGroup_id")]
        public int CONT_Data_ADGroup_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
         /// <summary>
         /// This is a plain int, so leaving it unset on a new object yields 0. No [ForeignKey] or
         /// navigation property is declared, so the link exists only as this id value.
         /// </summary>
         [Column("fk_CONT_Data_ADDomain_id")]
        public int fk_CONT_Data_ADDomain_id { get; set; }

        /// <summary>
        /// The string columns have no [Required] or length attribute, so annotation validation
        /// accepts null and any length. Property and column names are spelled identically,
        /// including their casing.
        /// </summary>
        [Column("sAMAccountName")]
        public string sAMAccountName { get; set; }

        [Column("distinguishedName")]
        public string distinguishedName { get; set; }

        [Column("objectCategory")]
        public string objectCategory { get; set; }

        [Column("cn")]
        public string cn { get; set; }

        [Column("name")]
        public string name { get; set; }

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
