/*
 * Holds the translated display text of a field type in UNDA_Code_ContentPropField_Type_Lang, one
 * row per type and language. Unlike CodeContentPropFieldLang, it has no Description column, only
 * the FieldType text.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentPropField_Type_Lang")]
    public class CodeContentPropFieldTypeLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_ContentPropField_Type_Lang_Id")]
        public Int32 UNDA_Code_ContentPropField_Type_Lang_Id { get; set; }

        /// <summary>
        /// Matches the CodeContentPropFieldType id by column name; as a plain Int32, an unset value
        /// is 0 rather than null.
        /// </summary>
        [Column("fk_UNDA_Code_ContentPropField_Type_Id")]
        public Int32 fk_UNDA_Code_ContentPropField_Type_Id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public Int32 fk_CORE_Code_Language_id { get; set; }

        [Column("FieldType")]
        public String FieldType { get; set; }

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
