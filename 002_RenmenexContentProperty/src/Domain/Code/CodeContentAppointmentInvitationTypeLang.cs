/*
 * Maps one per-language row of an appointment invitation type: the localized name and description
 * of a code entry, with its own hide flag and audit stamps. The row links to its parent code
 * through fk_UNDA_Code_ContentAppointmentInvitationType_Id and to a language through
 * fk_CORE_Code_Language_id. One code entry can therefore carry a separate text row for each
 * language.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Renmenex.ContentProperty.Domain.Attribute;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentAppointmentInvitationType_Lang")]
    public class CodeContentAppointmentInvitationTypeLang
    {
        /// <summary>
        /// Unlike the parent code entity's key, this key is also marked [AutoIncrement].
        /// </summary>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Code_ContentAppointmentInvitationType_Lang_Id")]
        public int UNDA_Code_ContentAppointmentInvitationType_Lang_Id { get; set; }

        /// <summary>
        /// Holds the UNDA_Code_ContentAppointmentInvitationType_Id of the code row that this text
        /// belongs to.
        /// </summary>
        [Column("fk_UNDA_Code_ContentAppointmentInvitationType_Id")]
        public int fk_UNDA_Code_ContentAppointmentInvitationType_Id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }  

        /// <summary>
        /// Localized display name of the invitation type in the row's language.
        /// </summary>
        [Column("InvitationType")]
        public string InvitationType { get; set; }  

        [Column("Description")]
        public string Description { get; set; }

        /// <summary>  
        /// 當設定為TRUE表示此項目Hide隱藏，反之設定為FALSE則顯示出來。
        /// </summary>
        [Column("Hide")]
        public bool Hide { get; set; }

        /// <summary>  
        /// Date_Created
        /// </summary>
        [Column("Date_Created")]
        public DateTime Date_Created { get; set; }

        /// <summary>  
        /// 建立時的UserId
        /// </summary>
        [Column("UserId_Created")]
        public int? UserId_Created { get; set; }

        /// <summary>  
        /// 修改時間
        /// </summary>
        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        /// <summary>  
        /// 修改時的UserId
        /// </summary>
        [Column("UserId_Modified")]
        public int? UserId_Modified { get; set; }
    }
}
