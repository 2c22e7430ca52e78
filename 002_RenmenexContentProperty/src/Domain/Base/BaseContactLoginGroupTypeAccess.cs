using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "ContactLogin_Group_Type_Access" of the database.
    /// </summary>
    [Table("UNDA_Base_ContactLogin_Group_Type_Access")]
    public class BaseContactLoginGroupTypeAccess
    {
        /// <summary>
        /// Gets or sets the ContactLogin_Group_Type_Access.
        /// </summary>
        /// <value>The ContactLogin_Group_Type_Access Id.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContactLogin_Group_Type_Access_id")]
        public Int32 UNDA_Base_ContactLogin_Group_Type_Access_id { get; set; }

        /// <summary>
        /// Referenceid to Client.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public Int32 fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Referenceid to ContactLogin_Group_Type.
        /// </summary>
        [Column("fk_UNDA_Base_ContactLogin_Group_Type_id")]
        public Int32 fk_UNDA_Base_ContactLogin_Group_Type_id { get; set; }


        /// <summary>
        /// Optional reference to a single contact login that receives access to the group type. It
        /// is nullable, so a row can also leave the grantee unset; this class adds no check that
        /// one is present.
        /// </summary>
        [Column("fk_CONT_Data_ContactLogin_Id")]
        public Nullable<Int32> fk_CONT_Data_ContactLogin_Id { get; set; }


        /// <summary>
        /// Marks whether the referenced login owns the group type. The value is three-state, so
        /// null must be treated as distinct from false when checking ownership.
        /// </summary>
        [Column("isOwner")]
        public Nullable<Boolean> isOwner { get; set; }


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
