using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "ContactLogin_Group" of the database.
    /// </summary>
    [Table("UNDA_Base_ContactLogin_Group")]
    public class BaseContactLoginGroup
    {
        /// <summary>
        /// Gets or sets the Id.
        /// </summary>
        /// <value>The Id.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContactLogin_Group_id")]
        public Int32 Id { get; set; }

        /// <summary>
        /// Referenceid to Client.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public Int32 fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Gets or sets the ContactLogin Group Id Web.
        /// </summary>
        /// <value>The ContactLogin Group Id Web.</value>
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public Int32 fk_CONT_Base_ContactLogin_Group_id { get; set; }

        /// <summary>
        /// Gets or sets the Data Obj Id Web.
        /// </summary>
        /// <value>The Data Obj Id Web.</value>
        [Column("fk_UNDA_Data_Obj_id_Web")]
        public Int32 fk_UNDA_Data_Obj_id_Web { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether  Active.
        /// </summary>
        /// <value>The a value indicating whether  Active.</value>
        [Column("Active")]
        public Boolean? Active { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether public.
        /// </summary>
        /// <value>The a value indicating whether public.</value>
        [Column("isPublic")]
        public Boolean? isPublic { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether  Hide.
        /// </summary>
        /// <value>The Hide.</value>
        [Column("Hide")]
        public Nullable<Boolean> Hide { get; set; }

        /// <summary>
        /// Gets or sets the Date Created.
        /// </summary>
        /// <value>The Date Created.</value>
        [Column("Date_Created")]
        public Nullable<DateTime> Date_Created { get; set; }

        /// <summary>
        /// Gets or sets the UserData Id Created.
        /// </summary>
        /// <value>The UserData Id Created.</value>
        [Column("UserID_Created")]
        public Nullable<Int32> UserID_Created { get; set; }

        /// <summary>
        /// Gets or sets the Date Modified.
        /// </summary>
        /// <value>The Date Modified.</value>
        [Column("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        /// <summary>
        /// Gets or sets the UserData Id Modified.
        /// </summary>
        /// <value>The UserData Id Modified.</value>
        [Column("UserID_Modified")]
        public Nullable<Int32> UserID_Modified { get; set; }

        /// <summary>
        /// Maps the PageName column. Unlike the other columns of this table, this one is a
        /// reference type, so a row without a page name reads back as null rather than as a default
        /// value, and callers that build links or labels from it should handle that case. No key or
        /// length attribute is set here, so this property itself places no limit on the stored
        /// text.
        /// </summary>
        [Column("PageName")]
        public string PageName { get; set; }
    }
}
