/*
 * Maps rows of table UNDA_Base_ContentProp_Detail_Lang onto this class through data-annotation
 * attributes. Each row holds up to three label strings under a detail id and a language id, with a
 * hide flag and audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Detail_Lang")]
    public class BaseContentPropDetailLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Detail_Lang_id")]
        public int UNDA_Base_ContentProp_Detail_Lang_id { get; set; } 

        /// <summary>
        /// Named after the key column of BaseContentPropDetail.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Detail_id")]
        public int fk_UNDA_Base_ContentProp_Detail_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }


        /// <summary>
        /// FieldLabel, FieldLabel_2 and FieldLabel_3 are independent nullable strings. Nothing in
        /// this class requires the later ones to be empty when an earlier one is.
        /// </summary>
        [Column("FieldLabel")]
        public string FieldLabel { get; set; } 

        [Column("FieldLabel_2")]
        public string FieldLabel_2 { get; set; } 

        [Column("FieldLabel_3")]
        public string FieldLabel_3 { get; set; } 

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
