/*
 * Maps a field type code to UNDA_Code_ContentPropField_Type, keyed by an id and identified in text
 * by FieldTypeKey, with a hide flag and audit columns.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentPropField_Type")]
    public class CodeContentPropFieldType
    {

        /// <summary>
        /// Unlike CodeContentPropField, this id carries AutoIncrement besides Key;
        /// CodeContentPropField refers to it through its nullable type id.
        /// </summary>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_ContentPropField_Type_Id")]
        public Int32 UNDA_Code_ContentPropField_Type_Id { get; set; }

        [Column("FieldTypeKey")]
        public String FieldTypeKey { get; set; }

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
