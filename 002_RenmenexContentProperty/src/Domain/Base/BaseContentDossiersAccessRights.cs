/*
 * Maps one row of the UNDA_Base_ContentDossiers_AccessRights table to a plain object, with
 * properties bound to columns by attribute. Each row pairs a dossier access entry with one rights
 * code and carries hide and audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentDossiers_AccessRights")]
    public class BaseContentDossiersAccessRights
    {

        #region "Properties"
        /// <summary>
        /// Primary key, also marked with the custom AutoIncrement attribute. It reads 0 on a new
        /// instance until it is set.
        /// </summary>
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentDossiers_AccessRights_id")]
        public int UNDA_Base_ContentDossiers_AccessRights_id { get; set; }

        /// <summary>
        /// Column named after the key of the dossier access table. No navigation property or
        /// foreign-key attribute ties the two here, so the link holds only by value.
        /// </summary>
        [Column("fk_UNDA_Base_ContentDossiers_Access_id")]
        public int fk_UNDA_Base_ContentDossiers_Access_id { get; set; }

        /// <summary>
        /// One rights code per row, so an access entry with three rights takes three rows.
        /// </summary>
        [Column("fk_UNDA_Code_Rights_id")]
        public int fk_UNDA_Code_Rights_id { get; set; }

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
