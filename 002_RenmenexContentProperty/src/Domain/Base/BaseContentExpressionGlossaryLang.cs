/*
 * Maps one row of UNDA_Base_ContentExpressionGlossary_Lang, which is the text of a glossary
 * expression in one language, linked by id to a glossary row and a language code.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentExpressionGlossary_Lang")]
    public class BaseContentExpressionGlossaryLang
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentExpressionGlossary_Lang_id")]
        public int UNDA_Base_ContentExpressionGlossary_Lang_id { get; set; }

        /// <summary>
        /// Matches the key column name of BaseContentExpressionGlossary. No navigation property or
        /// foreign-key attribute links the two classes.
        /// </summary>
        [Column("fk_UNDA_Base_ContentExpressionGlossary_id")]
        public int fk_UNDA_Base_ContentExpressionGlossary_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// Holds the expression text itself. As a reference type it is null on a new instance.
        /// </summary>
        [Column("ExpressionGlossary")]
        public string ExpressionGlossary { get; set; }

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
