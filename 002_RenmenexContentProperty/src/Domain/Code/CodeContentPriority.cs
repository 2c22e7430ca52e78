/*
 * Maps one row of UNDA_Code_ContentPriority through DataAnnotations attributes: each property is
 * bound to the column named in its Column attribute, and the id is marked as Key.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentPriority")]
    public class CodeContentPriority
    {

        /// <summary>
        /// Marked Key without the AutoIncrement marker that CodeContentPriorityLang uses; an unset
        /// Int32 id stays 0.
        /// </summary>
        [Key]
        [Column("UNDA_Code_ContentPriority_Id")]
        public Int32 UNDA_Code_ContentPriority_Id { get; set; }

        [Column("Hide")]
        public Boolean Hide { get; set; }

        [Column("Date_Created")]
        public DateTime Date_Created { get; set; }

        [Column("UserId_Created")]
        public Nullable<Int32> UserId_Created { get; set; }

        [Column("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        [Column("UserId_Modified")]
        public Nullable<Int32> UserId_Modified { get; set; }

    }
}
