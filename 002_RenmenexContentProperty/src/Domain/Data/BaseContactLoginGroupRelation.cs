/*
 * Maps one row of table CONT_Base_ContactLogin_Group_Relation onto a plain entity through data
 * annotations. [Table] names the table, and each [Column] names the column for its property, so
 * renaming a C# property leaves the mapped column unchanged. A row links two group ids as parent
 * and child, with an optional position, a hide flag and created/modified audit fields.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("CONT_Base_ContactLogin_Group_Relation")]
    public partial class BaseContactLoginGroupRelation
    {
        [Key, Column("CONT_Base_ContactLogin_Group_Relation_id")]
        public int CONT_Base_ContactLogin_Group_Relation_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
    
        /// <summary>
        /// Parent and child ids are both nullable, so a row can hold either side while the other is
        /// null. Null here is distinct from 0.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_id_Parent")]
        public Nullable<int> fk_CONT_Base_ContactLogin_Group_id_Parent { get; set; }

        [Column("fk_CONT_Base_ContactLogin_Group_id_Child")]
        public Nullable<int> fk_CONT_Base_ContactLogin_Group_id_Child { get; set; }

        /// <summary>
        /// Position is a nullable int. No attribute sets a range or order for it, so any value,
        /// including null, is accepted.
        /// </summary>
        [Column("Position")]
        public Nullable<int> Position { get; set; }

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
