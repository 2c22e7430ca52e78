/*
 * Maps an editor content status code to UNDA_Code_EditorContentStatus, with the same shape as
 * CodeContentStatus: an id, a hide flag and creation and modification audit columns, with the text
 * kept in CodeEditorContentStatusLang.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_EditorContentStatus")]
    public class CodeEditorContentStatus
    {
        /// <summary>
        /// Marked Key only, with no AutoIncrement; an unset Int32 id stays 0.
        /// </summary>
        [Key]
        [Column("UNDA_Code_EditorContentStatus_Id")]
        public Int32 UNDA_Code_EditorContentStatus_Id { get; set; }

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
