using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "ContactLoginRole_Lang" of the database.
    /// </summary>
    [Table("UNDA_Base_ContactLoginRole_Lang")]
    public class BaseContactLoginRoleLang
    {
        /// <summary>
        /// Gets or sets the Id.
        /// </summary>
        /// <value>The Id.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContactLoginRole_Lang_id")]
        public Int32 Id { get; set; }

        /// <summary>
        /// Referenceid to ContactLoginRole.
        /// </summary>
        [Column("fk_UNDA_Base_ContactLoginRole_id")]
        public Int32 fk_UNDA_Base_ContactLoginRole_id { get; set; }

        /// <summary>
        /// Gets or sets the Language Id.
        /// </summary>
        /// <value>The Language Id.</value>
        [Column("fk_CORE_Code_Language_id")]
        public Int32 fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// Gets or sets the name of the role.
        /// </summary>
        /// <value>The name of the role.</value>
        [Column("RoleName")]
        public String RoleName { get; set; }
        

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
