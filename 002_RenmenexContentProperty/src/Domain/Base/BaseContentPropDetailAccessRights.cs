/*
 * Maps rows of table UNDA_Base_ContentProp_Detail_AccessRights onto this class through
 * data-annotation attributes. Each row pairs one detail-access id with one rights code id, plus a
 * hide flag and audit fields, so that a single access row can list several rights through several
 * rows here.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using System;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Detail_AccessRights")]
    public class BaseContentPropDetailAccessRights
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Detail_AccessRights_id")]
        public int UNDA_Base_ContentProp_Detail_AccessRights_id { get; set; }

        /// <summary>
        /// Named after the key column of BaseContentPropDetailAccess.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Detail_Access_id")]
        public int fk_UNDA_Base_ContentProp_Detail_Access_id { get; set; }

        /// <summary>
        /// Non-nullable, so it reads 0 when unset. Nothing here stops the same rights id from
        /// appearing twice for one access row.
        /// </summary>
        [Column("fk_UNDA_Code_Rights_id")]
        public int fk_UNDA_Code_Rights_id { get; set; }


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
