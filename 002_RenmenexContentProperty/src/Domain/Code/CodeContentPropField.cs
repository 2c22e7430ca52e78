/*
 * Maps a content property field code to UNDA_Code_ContentPropField, pairing a text key with an
 * optional field type id, a hide flag and audit columns for creation and modification.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentPropField")]
    public class CodeContentPropField
    {
        [Key]
        [Column("UNDA_Code_ContentPropField_Id")]
        public Int32 UNDA_Code_ContentPropField_Id { get; set; }

        /// <summary>
        /// Nullable, so a field can exist with no type id set; when set, its column name matches
        /// UNDA_Code_ContentPropField_Type_Id.
        /// </summary>
        [Column("fk_UNDA_Code_ContentPropField_Type_Id")]
        public Nullable<Int32> fk_UNDA_Code_ContentPropField_Type_Id { get; set; }

        [Column("ContentPropFieldKey")]
        public String ContentPropFieldKey { get; set; }

        [Column("Hide")]
        public Boolean Hide { get; set; }

        /// <summary>
        /// Not nullable, so a row never given a value here holds DateTime.MinValue.
        /// </summary>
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
