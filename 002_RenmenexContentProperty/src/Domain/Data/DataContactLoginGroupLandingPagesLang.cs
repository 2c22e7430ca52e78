/*
 * Entity for table UNDA_Data_ContactLogin_Group_LandingPages_Lang. For a landing page id and a
 * language id, a row holds an optional link-target object id, a page URL, a name for the URL, a
 * hide flag and audit fields.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    using System;
    using System.ComponentModel.DataAnnotations;
    using System.ComponentModel.DataAnnotations.Schema;
    
    [Table("UNDA_Data_ContactLogin_Group_LandingPages_Lang")]
    public partial class DataContactLoginGroupLandingPagesLang
    {
        [Key, Column("UNDA_Data_ContactLogin_Group_LandingPages_Lang_id")]
        public int UNDA_Data_ContactLogin_Group_LandingPages_Lang_id { get; set; }

        /// <summary>
        /// The landing page id and the language id are required ints, whereas the link-target id
        /// below is nullable.
        /// </summary>
        [Column("fk_UNDA_Data_ContactLogin_Group_LandingPages_id")]
        public int fk_UNDA_Data_ContactLogin_Group_LandingPages_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// This column name has no fk_ prefix, and the attribute string has to match the table's
        /// column exactly, so it must be kept as written.
        /// </summary>
        [Column("UNDA_Data_Obj_id_LinkTo")]
        public Nullable<int> UNDA_Data_Obj_id_LinkTo { get; set; }

        /// <summary>
        /// PageURL and NameURL are unconstrained strings, and no attribute checks their format or
        /// length.
        /// </summary>
        [Column("PageURL")]
        public string PageURL { get; set; }

        [Column("NameURL")]
        public string NameURL { get; set; }
        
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
