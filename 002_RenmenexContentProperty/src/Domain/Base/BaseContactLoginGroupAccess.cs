using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "ContactLogin_Group_Access" of the database.
    /// </summary>
    [Table("UNDA_Base_ContactLogin_Group_Access")]
    public class BaseContactLoginGroupAccess
    {
        /// <summary>
        /// Gets or sets the ContactLogin_Group_Access.
        /// </summary>
        /// <value>The ContactLogin_Group_Access Id.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContactLogin_Group_Access_id")]
        public Int32 UNDA_Base_ContactLogin_Group_Access_id { get; set; }

        /// <summary>
        /// Referenceid to Client.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public Int32 fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Referenceid to ContactLogin_Group.
        /// </summary>
        [Column("fk_UNDA_Base_ContactLogin_Group_id")]
        public Int32 fk_UNDA_Base_ContactLogin_Group_id { get; set; }


        /// <summary>
        /// Optional reference to a contact login group in the CONT schema. It is nullable, unlike
        /// the required UNDA group reference above, so an access entry can exist without it.
        /// Together with the login reference below, it says who the entry grants access to; a null
        /// here usually means the entry targets a single login instead of a group.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public Nullable<Int32> fk_CONT_Base_ContactLogin_Group_id { get; set; }


        /// <summary>
        /// Optional reference to a single contact login. Because both this and the group reference
        /// can be null, the type itself does not enforce that at least one of them is set.
        /// </summary>
        [Column("fk_CONT_Data_ContactLogin_Id")]
        public Nullable<Int32> fk_CONT_Data_ContactLogin_Id { get; set; }


        /// <summary>
        /// Marks whether the grantee of this entry owns the group. Null is not the same as false,
        /// so any check should compare against true explicitly.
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
