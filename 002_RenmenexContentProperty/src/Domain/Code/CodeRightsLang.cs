/*
 * Holds the name and description of a right in one language, mapped to UNDA_Code_Rights_Lang. A
 * right whose RightKey is stored once in CodeRights can have several rows here, each with the same
 * right id and a different language id.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_Rights_Lang")]
    public class CodeRightsLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_Rights_Lang_Id")]
        public Int32 UNDA_Code_Rights_Lang_Id { get; set; }

        [Column("fk_UNDA_Code_Rights_Id")]
        public Int32 fk_UNDA_Code_Rights_Id { get; set; }

        /// <summary>
        /// Int32 language id, stored under the same column name, fk_CORE_Code_Language_id, as in
        /// every other Lang class.
        /// </summary>
        [Column("fk_CORE_Code_Language_id")]
        public Int32 fk_CORE_Code_Language_id { get; set; }

        [Column("RightName")]
        public String RightName { get; set; }

        [Column("Description")]
        public String Description { get; set; }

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
