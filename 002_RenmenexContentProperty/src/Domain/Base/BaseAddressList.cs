using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{

    /// <summary>
    /// Basisklasse für eine AddressList.
    /// </summary>
    [Table("UNDA_Base_AddressList")]
    public class BaseAddressList
    {
        /// <summary>
        /// Gets or sets the AddressList Id.
        /// </summary>
        /// <value>The AddressList Id.</value>
        [Key]
        [Column("UNDA_Base_AddressList_id")]
        public Int32 UNDA_Base_AddressList_id { get; set; }

        /// <summary>
        /// Gets or sets the Client Id.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public Int32 fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Gets or sets the Content Id.
        /// </summary>
        [Column("fk_CONT_Base_AddressList_id")]
        public Int32 fk_CONT_Base_AddressList_id { get; set; }

        /// <summary>
        /// Required reference to the web data object. Unlike the other entities in this set, the
        /// key of this class has no AutoIncrement attribute, so UNDA_Base_AddressList_id is not
        /// marked as generated. Code that inserts new rows must therefore assign the id itself, or
        /// make sure the database supplies it, or inserts can collide on the key.
        /// </summary>
        [Column("fk_UNDA_Data_Obj_id_Web")]
        public Int32 fk_UNDA_Data_Obj_id_Web { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether active.
        /// </summary>
        /// <value>The a value indicating whether active.</value>
        [Column("Active")]
        public Boolean? Active { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether hide.
        /// </summary>
        /// <value>The a value indicating whether hide.</value>
        [Column("Hide")]
        public Nullable<Boolean> Hide { get; set; }

        /// <summary>
        /// Gets or sets the DateData created.
        /// </summary>
        /// <value>The DateData created.</value>
        [Column("Date_Created")]
        public Nullable<DateTime> Date_Created { get; set; }

        /// <summary>
        /// Gets or sets the UserData id created.
        /// </summary>
        /// <value>The UserData id created.</value>
        [Column("UserID_Created")]
        public Nullable<Int32> UserID_Created { get; set; }

        /// <summary>
        /// Gets or sets the DateData modified.
        /// </summary>
        /// <value>The DateData modified.</value>
        [Column("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        /// <summary>
        /// Gets or sets the UserData id modified.
        /// </summary>
        /// <value>The UserData id modified.</value>
        [Column("UserID_Modified")]
        public Nullable<Int32> UserID_Modified { get; set; }
    }
}
