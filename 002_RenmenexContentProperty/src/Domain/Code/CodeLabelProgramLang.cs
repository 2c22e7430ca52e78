/*
 * Holds the text of a program label for one language in UNDA_Code_LabelProgram_Lang, linked by id
 * to a CodeLabelProgram row and a language. It follows the lowercase, all-nullable audit columns
 * of CodeLabelProgram rather than the Date_Created style of the other attributed classes in this
 * namespace.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_LabelProgram_Lang")]
    public class CodeLabelProgramLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_LabelProgram_Lang_id")]
        public Int32 UNDA_Code_LabelProgram_Lang_id { get; set; }

        [Column("fk_UNDA_Code_LabelProgram_id")]
        public Int32 fk_UNDA_Code_LabelProgram_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public Int32 fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// One Label text per row; there is no Description column.
        /// </summary>
        [Column("Label")]
        public String Label { get; set; }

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
