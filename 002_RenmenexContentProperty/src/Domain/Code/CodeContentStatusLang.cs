/*
 * Holds a content status name and description for one language in UNDA_Code_ContentStatus_Lang.
 * Its two int link columns pair it with a CodeContentStatus id and a language id, so a status
 * shown in three languages has three rows sharing the same status id.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentStatus_Lang")]
    public class CodeContentStatusLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_ContentStatus_Lang_Id")]
        public Int32 UNDA_Code_ContentStatus_Lang_Id { get; set; }

        [Column("fk_UNDA_Code_ContentStatus_Id")]
        public Int32 fk_UNDA_Code_ContentStatus_Id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public Int32 fk_CORE_Code_Language_id { get; set; }

        [Column("ContentStatus")]
        public String ContentStatus { get; set; }

        [Column("Description")]
        public String Description { get; set; }

        /// <summary>
        /// Hide is a plain Boolean here, so an unset value is false.
        /// </summary>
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
