/*
 * Maps rows of table UNDA_Base_ContentTags onto this class through data-annotation attributes. A
 * row holds a client id and a web object id, active, public and hide flags, and created and
 * modified audit fields. No tag text column is mapped here.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentTags")]
    public class BaseContentTags
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentTags_id")]
        public int UNDA_Base_ContentTags_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// A non-nullable int, so it reads 0 until it is set.
        /// </summary>
        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }


        [Column("Active")]
        public bool? Active { get; set; }

        /// <summary>
        /// Nullable, so it is true, false or null. Readers must treat null separately from false.
        /// </summary>
        [Column("isPublic")]
        public bool? isPublic { get; set; }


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
