/*
 * Maps a rights code to UNDA_Code_Rights, identifying each right by its id and a RightKey text,
 * with a hide flag and creation and modification audit columns.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_Rights")]
    public class CodeRights
    {
        /// <summary>
        /// Key without AutoIncrement, unlike the id of CodeRightsLang.
        /// </summary>
        [Key]
        [Column("UNDA_Code_Rights_Id")]
        public Int32 UNDA_Code_Rights_Id { get; set; }

        [Column("RightKey")]
        public String RightKey { get; set; }

        [Column("Hide")]
        public Boolean Hide { get; set; }

        /// <summary>
        /// Non-nullable, so an unset value is DateTime.MinValue.
        /// </summary>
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
