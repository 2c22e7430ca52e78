/*
 * Holds a group type name for one language in CONT_Base_ContactLogin_Group_Type_Lang, linked by id
 * to a BaseContactLoginGroupType row and to a language through the same fk_CORE_Code_Language_id
 * column the code Lang classes use.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Data
{

    [Table("CONT_Base_ContactLogin_Group_Type_Lang")]
    public class BaseContactLoginGroupTypeLang
    {
        [Key]
        [Column("CONT_Base_ContactLogin_Group_Type_Lang_id")]
        public int CONT_Base_ContactLogin_Group_Type_Lang_id { get; set; }

        [Column("fk_CONT_Base_ContactLogin_Group_Type_id")]
        public int fk_CONT_Base_ContactLogin_Group_Type_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }

        [Column("GroupTypeName")]
        public string GroupTypeName { get; set; }

        /// <summary>
        /// Hide and all audit columns are nullable here, so this class needs only its ids and name
        /// filled in.
        /// </summary>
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
