/*
 * Maps a program label key to UNDA_Code_LabelProgram. Its audit columns use lowercase names such
 * as created_date and modified_uid, and all of them, including hide, are nullable.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_LabelProgram")]
    public class CodeLabelProgram
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_LabelProgram_id")]
        public Int32 UNDA_Code_LabelProgram_id { get; set; }

        [Column("Label_Key")]
        public String Label_Key { get; set; }

        /// <summary>
        /// Nullable Boolean, so besides true and false a row may hold null here.
        /// </summary>
        [Column("hide")]
        public Nullable<Boolean> hide { get; set; }

        [Column("created_date")]
        public Nullable<DateTime> created_date { get; set; }

        [Column("created_uid")]
        public Nullable<Int32> created_uid { get; set; }

        [Column("modified_date")]
        public Nullable<DateTime> modified_date { get; set; }

        [Column("modified_uid")]
        public Nullable<Int32> modified_uid { get; set; }
    }
}
