/*
 * Stores the per-language name and description of a content property field in
 * UNDA_Code_ContentPropField_Lang. Each row is linked by id to one CodeContentPropField row and to
 * one language, so translations are added as extra rows rather than extra columns.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentPropField_Lang")]
    public class CodeContentPropFieldLang
    {
        /// <summary>
        /// This id carries AutoIncrement in addition to Key, unlike the id of CodeContentPropField.
        /// </summary>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_ContentPropField_Lang_Id")]
        public Int32 UNDA_Code_ContentPropField_Lang_Id { get; set; }

        [Column("fk_UNDA_Code_ContentPropField_Id")]
        public Int32 fk_UNDA_Code_ContentPropField_Id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public Int32 fk_CORE_Code_Language_id { get; set; }

        [Column("ContentPropFieldName")]
        public String ContentPropFieldName { get; set; }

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
