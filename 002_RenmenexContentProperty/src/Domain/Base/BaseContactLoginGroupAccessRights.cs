using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "ContactLogin_Group_AccessRights" of the database.
    /// </summary>
    [Table("UNDA_Base_ContactLogin_Group_AccessRights")]
    public class BaseContactLoginGroupAccessRights
    {
        /// <summary>
        /// Gets or sets the ContactLogin_Group_AccessRights.
        /// </summary>
        /// <value>The ContactLogin_Group_AccessRights.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContactLogin_Group_AccessRights_id")]
        public Int32 UNDA_Base_ContactLogin_Group_AccessRights_id { get; set; }

        /// <summary>
        /// Referenceid to ContactLogin_Group_Access.
        /// </summary>
        [Column("fk_UNDA_Base_ContactLogin_Group_Access_id")]
        public Int32 fk_UNDA_Base_ContactLogin_Group_Access_id { get; set; }


        /// <summary>
        /// Required reference to a code table of rights. Each row of this table pairs one access
        /// entry with one right, so an entry with several rights is stored as several rows. The
        /// class sets no unique key on this pair, so duplicate rows for the same entry and right
        /// are not prevented here and have to be ruled out by the database or by the calling code.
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
