/*
 * Stores a group's name in one language in CONT_Base_ContactLogin_Group_Lang; each row carries the
 * id of one CONTBaseContactLoginGroup row and a language id, so a group named in two languages has
 * two rows with the same group id.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Data
{

    [Table("CONT_Base_ContactLogin_Group_Lang")]
    public class CONTBaseContactLoginGroupLang
    {
        [Key]
        [Column("CONT_Base_ContactLogin_Group_Lang_id")]
        public int CONT_Base_ContactLogin_Group_Lang_id { get; set; }

        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public int fk_CONT_Base_ContactLogin_Group_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// The only text column; there is no description, unlike most code Lang classes.
        /// </summary>
        [Column("GroupName")]
        public string GroupName { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }

        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }

    }
}
