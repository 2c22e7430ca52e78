/*
 * Maps rows of table UNDA_Base_ContentStatus onto this class through data-annotation attributes. A
 * row links a client id and a web object id to a status code id, and carries active, position,
 * default and hide fields together with created and modified audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentStatus")]
    public class BaseContentStatus
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentStatus_id")]
        public int UNDA_Base_ContentStatus_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }

        /// <summary>
        /// Non-nullable like the other two ids, so all three read 0 until set.
        /// </summary>
        [Column("fk_UNDA_Code_ContentStatus_id")]
        public int fk_UNDA_Code_ContentStatus_id { get; set; }


        [Column("Active")]
        public bool? Active { get; set; }

        /// <summary>
        /// Nullable; this class does not order rows by it or keep it unique.
        /// </summary>
        [Column("Position")]
        public int? Position { get; set; }

        /// <summary>
        /// Nullable flag. Nothing in this class limits how many rows for one web object are marked
        /// as default, so that rule, if wanted, has to be kept elsewhere.
        /// </summary>
        [Column("isDefault")]
        public bool? isDefault { get; set; }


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
