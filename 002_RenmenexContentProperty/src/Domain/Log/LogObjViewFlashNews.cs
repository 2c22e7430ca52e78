/*
 * Maps one row of UNDA_Log_Obj_View_FlashNews through Table and Column attributes, recording per
 * session and object whether a confirmation happened and when.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Log
{
    [Table("UNDA_Log_Obj_View_FlashNews")]
    public class LogObjViewFlashNews
    {

        [Column("UNDA_Log_Obj_View_FlashNews_id")]
        public int UNDA_Log_Obj_View_FlashNews_id { get; set; }

        [Column("fk_CORE_Log_Session_id")]
        public int? fk_CORE_Log_Session_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int? fk_CORE_Code_Language_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id")]
        public int? fk_UNDA_Data_Obj_id { get; set; }

        /// <summary>
        /// Confirm and Date_Confirm are independent nullable columns, so either may be null while
        /// the other is set.
        /// </summary>
        [Column("Confirm")]
        public bool? Confirm { get; set; }

        [Column("Date_Confirm")]
        public DateTime? Date_Confirm { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
    }
}
