/*
 * Maps one row of the UNDA_Code_ContentAppointmentInvitationType table. The row is a
 * language-neutral code entry holding only its id, a hide flag and audit stamps for creation and
 * last change. Readable names and descriptions for each language live in separate _Lang rows that
 * point back to this id.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Code
{
    [Table("UNDA_Code_ContentAppointmentInvitationType")]
    public class CodeContentAppointmentInvitationType
    {
        /// <summary>
        /// This key carries no [AutoIncrement] mark, unlike the key of the matching _Lang entity.
        /// </summary>
        [Key]
        [Column("UNDA_Code_ContentAppointmentInvitationType_Id")]
        public int  UNDA_Code_ContentAppointmentInvitationType_Id { get; set; }
         
        /// <summary>  
        /// 当設定為TRUE表示此項目Hide隱藏，反之設定為FALSE則顯示出來。
        /// </summary>
        [Column("Hide")]
        public bool Hide { get; set; }  

        /// <summary>  
        /// Date_Created。
        /// </summary>
        [Column("Date_Created")]
        public DateTime Date_Created { get; set; } 

        /// <summary>  
        /// 建立時的UserId。
        /// </summary>
        [Column("UserId_Created")]
        public int? UserId_Created { get; set; }

        /// <summary>  
        /// 修改時間。
        /// </summary>
        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        /// <summary>  
        /// 修改時的UserId。
        /// </summary>
        [Column("UserId_Modified")]
        public int? UserId_Modified { get; set; }
    }
}
