using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "ContactLoginRole_Rights" of the database.
    /// </summary>
    [Table("UNDA_Base_ContactLoginRole_Rights")]
    public class BaseContactLoginRoleRights
    {
        /// <summary>
        /// Gets or sets the UNDA_Base_ContactLoginRole_Rights_id.
        /// </summary>
        /// <value>The ContactLoginRole_Rights Id.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContactLoginRole_Rights_id")]
        public Int32 UNDA_Base_ContactLoginRole_Rights_id { get; set; }

        /// <summary>
        /// Referenceid to ContactLoginRole.
        /// </summary>
        [Column("fk_UNDA_Base_ContactLoginRole_id")]
        public Int32 fk_UNDA_Base_ContactLoginRole_id { get; set; }


        /// <summary>
        /// Required reference to a code table of rights. A role with several rights is stored as
        /// one row per right. The only declared key is the auto-increment id, so nothing in this
        /// class stops the same role and right from being stored twice; readers may need to
        /// deduplicate.
        /// </summary>
        [Column("fk_UNDA_Code_Rights_id")]
        public Int32 fk_UNDA_Code_Rights_id { get; set; }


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
    }
}
