/*
 * Maps one load log row to UNDA_Log_Obj_Load through Table and Column attributes. It records the
 * loaded object, a second object marked as loader, an info link, the load time, and whether and
 * when the object was viewed.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Log
{
    [Table("UNDA_Log_Obj_Load")]
    public class LogObjLoad
    {

        [Column("UNDA_Log_Obj_Load_id")]
        public int UNDA_Log_Obj_Load_id { get; set; }

        [Column("fk_CORE_Log_Session_id")]
        public int? fk_CORE_Log_Session_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int? fk_CORE_Code_Language_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id")]
        public int? fk_UNDA_Data_Obj_id { get; set; }

        /// <summary>
        /// A second object reference, distinct from fk_UNDA_Data_Obj_id above.
        /// </summary>
        [Column("fk_UNDA_Data_Obj_id_Loader")]
        public int? fk_UNDA_Data_Obj_id_Loader { get; set; }

        [Column("fk_UNDA_Log_Obj_Info_id")]
        public int? fk_UNDA_Log_Obj_Info_id { get; set; }

        [Column("Date_Load")]
        public DateTime? Date_Load { get; set; }

        /// <summary>
        /// Viewed and Date_Viewed are separate nullable columns, and nothing here sets one from the
        /// other.
        /// </summary>
        [Column("Viewed")]
        public bool? Viewed { get; set; }

        [Column("Date_Viewed")]
        public DateTime? Date_Viewed { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
    }
}
