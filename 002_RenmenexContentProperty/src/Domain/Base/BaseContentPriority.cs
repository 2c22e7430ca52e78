/*
 * Maps one row of UNDA_Base_ContentPriority, an entry scoped to a client and a web object that
 * points at a priority code and carries active, position, default, hide and audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentPriority")]
    public class BaseContentPriority
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentPriority_id")]
        public int UNDA_Base_ContentPriority_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }

        /// <summary>
        /// Required int holding the priority code id. It is 0 on a new instance.
        /// </summary>
        [Column("fk_UNDA_Code_ContentPriority_id")]
        public int fk_UNDA_Code_ContentPriority_id { get; set; }

        [Column("Active")]
        public bool? Active { get; set; }

        /// <summary>
        /// Nullable int, so a row without a position reads null. This class applies no ordering
        /// rule.
        /// </summary>
        [Column("Position")]
        public int? Position { get; set; }

        /// <summary>
        /// Nullable flag. Nothing here limits how many rows set it to true.
        /// </summary>
        [Column("isDefault")]
        public bool? isDefault { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created
        { get; set; }

        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        public DateTime? Date_Modified
        { get; set; }

        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }
        #endregion
    }
}
