/*
 * Maps a contact login group to CONT_Base_ContactLogin_Group. Each group belongs to a client by a
 * required id, may point to a group type and an org group type through nullable ids, and carries a
 * required Active flag, a nullable Hide flag, audit columns and a nullable FromActiveDirectory
 * flag.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Data
{

    [Table("CONT_Base_ContactLogin_Group")]
    public class CONTBaseContactLoginGroup
    {
        [Key]
        [Column("CONT_Base_ContactLogin_Group_id")]
        public int CONT_Base_ContactLogin_Group_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Nullable, so a group may have no BaseContactLoginGroupType id at all.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_Type_id")]
        public int? fk_CONT_Base_ContactLogin_Group_Type_id { get; set; }

        [Column("fk_CONT_Code_OrgGroupType_id")]
        public int? fk_CONT_Code_OrgGroupType_id { get; set; }

        [Column("Active")]
        public bool Active { get; set; }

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

        [Column("FromActiveDirectory")]
        public bool? FromActiveDirectory { get; set; }


    }
}
