/*
 * Maps rows of table UNDA_Base_ContentProp_Structure_Lang onto this class through data-annotation
 * attributes. Each row holds a StructureLabel string under a structure id and a language id, with
 * a hide flag and audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Structure_Lang")]
    public class BaseContentPropStructureLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Structure_Lang_id")]
        public int UNDA_Base_ContentProp_Structure_Lang_id { get; set; }

        /// <summary>
        /// Named after the key column of BaseContentPropStructure.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Structure_id")]
        public int fk_UNDA_Base_ContentProp_Structure_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }


        /// <summary>
        /// Nullable string. Nothing here enforces one label per structure and language pair.
        /// </summary>
        [Column("StructureLabel")]
        public string StructureLabel { get; set; }


        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created" )]
        public DateTime? Date_Created { get; set; }

        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }
    }
}
