/*
 * Maps rows of table UNDA_Base_ContentProp_Basic_Lang onto this class through data-annotation
 * attributes. Each row stores a ContentPropSettingName text under two integer ids,
 * fk_UNDA_Base_ContentProp_Basic_id and fk_CORE_Code_Language_id, with a hide flag and audit
 * fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Basic_Lang")]
    public class BaseContentPropBasicLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Basic_Lang_id")]
        public int UNDA_Base_ContentProp_Basic_Lang_id { get; set; }

        /// <summary>
        /// Named after the key column of BaseContentPropBasic. Being a non-nullable int, it holds 0
        /// until it is set.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Basic_id")]
        public int fk_UNDA_Base_ContentProp_Basic_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }


        /// <summary>
        /// A plain string that may be null. This class does not check its length or content.
        /// </summary>
        [Column("ContentPropSettingName")]
        public string ContentPropSettingName { get; set; }


        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }

        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }
    }
}
