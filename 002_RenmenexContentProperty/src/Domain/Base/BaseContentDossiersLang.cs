/*
 * Maps one row of UNDA_Base_ContentDossiers_Lang, which holds a dossier's name in one language
 * under its own key.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentDossiers_Lang")]
    public class BaseContentDossiersLang
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentDossiers_Lang_id")]
        public int UNDA_Base_ContentDossiers_Lang_id { get; set; }

        /// <summary>
        /// The parent dossier id and the language id are plain ints, so a new instance holds 0 in
        /// both until they are set. Each language of a dossier is a separate row.
        /// </summary>
        [Column("fk_UNDA_Base_ContentDossiers_id")]
        public int fk_UNDA_Base_ContentDossiers_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// A string, so it is null on a new instance until assigned.
        /// </summary>
        [Column("DossierName")]
        public string DossierName { get; set; }

        /// <summary>
        /// Nullable, so a row can read null as well as true or false.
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
