/*
 * Maps one row of UNDA_Base_ContentExpressionGlossary, which ties a client and a web object to an
 * optional origin and carries active, hide and audit fields. BaseContentExpressionGlossaryLang
 * holds a column named after this key for the per-language texts.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentExpressionGlossary")]
    public class BaseContentExpressionGlossary
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentExpressionGlossary_id")]
        public int UNDA_Base_ContentExpressionGlossary_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }

        /// <summary>
        /// Among the ids, only this one is nullable. A row may have no origin, while the client and
        /// web object ids always hold an int, which is 0 if unset.
        /// </summary>
        [Column("fk_UNDA_Data_ObjContent_Origin_id")]
        public int? fk_UNDA_Data_ObjContent_Origin_id { get; set; }

        /// <summary>
        /// Active and Hide are both nullable, so null is a third state beside true and false.
        /// </summary>
        [Column("Active")]
        public bool? Active { get; set; }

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
