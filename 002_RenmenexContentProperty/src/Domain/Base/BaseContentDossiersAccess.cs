using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "UNDA_Base_ContentDossiers_Access" of the database.
    /// </summary>
    [Table("UNDA_Base_ContentDossiers_Access")]
    public class BaseContentDossiersAccess
    {
        /// <summary>
        /// Gets or sets the UNDA_Base_ContentDossiers_Access.
        /// </summary>
        /// <value>The ContentDossiers_Access Id.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentDossiers_Access_id")]
        public Int32 UNDA_Base_ContentDossiers_Access_id { get; set; }

        /// <summary>
        /// Referenceid to Client.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public Int32 fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Referenceid to ContentDossiers.
        /// </summary>
        [Column("fk_UNDA_Base_ContentDossiers_id")]
        public Int32 fk_UNDA_Base_ContentDossiers_id { get; set; }


        /// <summary>
        /// Optional reference to a contact login group that receives access to the dossier. It is
        /// nullable, so an access row may target a single login instead, as set below.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public Nullable<Int32> fk_CONT_Base_ContactLogin_Group_id { get; set; }
        


        /// <summary>
        /// Optional reference to a single contact login that receives access. Both grantee
        /// references are nullable, and this class does not require either of them to be set.
        /// </summary>
        [Column("fk_CONT_Data_ContactLogin_Id")]
        public Nullable<Int32> fk_CONT_Data_ContactLogin_Id { get; set; }


        /// <summary>
        /// Marks whether the grantee owns the dossier. It is nullable, so code must treat null and
        /// false separately, for example by testing for == true.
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
