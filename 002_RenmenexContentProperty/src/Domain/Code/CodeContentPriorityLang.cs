/*
 * Holds one language-specific text row for a content priority, mapped to
 * UNDA_Code_ContentPriority_Lang. Two int columns tie each row to a base priority id and a
 * language id, so one priority can have several rows, one per language.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentPriority_Lang")]
    public class CodeContentPriorityLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_ContentPriority_Lang_Id")]
        public Int32 UNDA_Code_ContentPriority_Lang_Id { get; set; }

        /// <summary>
        /// Int32 rather than nullable, so an unset value is 0; for priority id 3 described in two
        /// languages, both rows carry 3 here.
        /// </summary>
        [Column("fk_UNDA_Code_ContentPriority_Id")]
        public Int32 fk_UNDA_Code_ContentPriority_Id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public Int32 fk_CORE_Code_Language_id { get; set; }

        [Column("PriorityName")]
        public String PriorityName { get; set; }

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
