/*
 * Maps a content status code to UNDA_Code_ContentStatus; the row itself holds only the id, a hide
 * flag and audit columns, while its readable text sits in CodeContentStatusLang rows.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentStatus")]
    public class CodeContentStatus
    {

        [Key]
        [Column("UNDA_Code_ContentStatus_Id")]
        public Int32 UNDA_Code_ContentStatus_Id { get; set; }

        [Column("Hide")]
        public Boolean Hide { get; set; }

        [Column("Date_Created")]
        public DateTime Date_Created { get; set; }

        [Column("UserId_Created")]
        public Nullable<Int32> UserId_Created { get; set; }

        /// <summary>
        /// Date_Modified and UserId_Modified are both nullable, so a row that was never modified
        /// can leave them null.
        /// </summary>
        [Column("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        [Column("UserId_Modified")]
        public Nullable<Int32> UserId_Modified { get; set; }

    }
}
