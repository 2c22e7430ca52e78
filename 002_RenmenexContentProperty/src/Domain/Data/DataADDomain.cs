using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Data_ADDomain")]
    public partial class DataADDomain
    {
        [Key, Column("CONT_Data_ADDomain_id")]
        public int CONT_Data_ADDomain_id { get; set; }

        /// <summary>
        /// This is a non-nullable int, so an entity created without setting it carries client id 0
        /// rather than null.
        /// </summary>
        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        [Column("Name")]
        public string Name { get; set; }

        [Column("Hide")]
        public Nullable<bool> Hide { get; set; }

        [Column("Date_Created")]
        public Nullable<DateTime> Date_Created { get; set; }

        [Column("UserID_Created")]
        public Nullable<int> UserID_Created { get; set; }

        [Column("Date_Modified")]
        public Nullable<DateTime> Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public Nullable<int> UserID_Modified { get; set; }
    }
}
