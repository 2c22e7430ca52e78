using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    /// <summary>
    /// Base class for the entity "ContactLoginRole" of the database.
    /// </summary>
    [Table("UNDA_Base_ContactLoginRole")]
    public class BaseContactLoginRole
    {
        /// <summary>
        /// Gets or sets the UNDA_Base_ContactLoginRole.
        /// </summary>
        /// <value>The ContactLoginRole Id.</value>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContactLoginRole_id")]
        public Int32 UNDA_Base_ContactLoginRole_id { get; set; }

        /// <summary>
        /// Referenceid to Client.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public Int32 fk_CORE_Base_Client_id { get; set; }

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
