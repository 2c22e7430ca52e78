/*
 * Maps one row of UNDA_Base_ContentOrigin, an origin record owned by a client and a web object,
 * with active, public and hide flags and audit fields. BaseContentOriginLang and
 * BaseContentOriginAccess each hold a column named after this key.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentOrigin")]
    public class BaseContentOrigin
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentOrigin_id")]
        public int UNDA_Base_ContentOrigin_id { get; set; }

        /// <summary>
        /// The client and web object ids are required ints and read 0 on a new instance.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }

        [Column("Active")]
        public bool? Active { get; set; }

        [Column("isPublic")]
        public bool? isPublic { get; set; }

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
