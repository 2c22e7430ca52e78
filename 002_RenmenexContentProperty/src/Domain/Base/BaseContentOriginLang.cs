/*
 * Maps one row of UNDA_Base_ContentOrigin_Lang, the per-language text of a content origin, linked
 * by id to the origin and to a language code.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentOrigin_Lang")]
    public class BaseContentOriginLang
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentOrigin_Lang_id")]
        public int UNDA_Base_ContentOrigin_Lang_id { get; set; }

        [Column("fk_UNDA_Base_ContentOrigin_id")]
        public int fk_UNDA_Base_ContentOrigin_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// The text is stored in a column named GroupName rather than one named after the origin.
        /// It is null until assigned.
        /// </summary>
        [Column("GroupName")]
        public string GroupName { get; set; }

        /// <summary>
        /// Hide and the audit fields are nullable, so null is a possible value on read.
        /// </summary>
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
