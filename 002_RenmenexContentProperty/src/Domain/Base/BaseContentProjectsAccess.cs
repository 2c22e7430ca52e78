/*
 * Maps one row of UNDA_Base_ContentProjects_Access, which links a project to a login group or a
 * single login within a client and carries an owner flag and audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProjects_Access")]
    public class BaseContentProjectsAccess
    {

        #region "Properties"
        [Key()]
        [AutoIncrement()]
        [Column("UNDA_Base_ContentProjects_Access_id")]
        public int UNDA_Base_ContentProjects_Access_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Project id, matching the key column of BaseContentProjects.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProjects_id")]
        public int fk_UNDA_Base_ContentProjects_id { get; set; }

        /// <summary>
        /// The group id and login id are both nullable. This class neither requires one of them nor
        /// forbids setting both.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public int? fk_CONT_Base_ContactLogin_Group_id { get; set; }

        [Column("fk_CONT_Data_ContactLogin_Id")]
        public int? fk_CONT_Data_ContactLogin_Id { get; set; }

        /// <summary>
        /// Nullable, so a null value reads differently from false.
        /// </summary>
        [Column("isOwner")]
        public bool? isOwner { get; set; }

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
