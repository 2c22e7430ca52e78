/*
 * Maps one view log row to UNDA_Log_Obj_View through Table and Column attributes. It records the
 * viewed object and a referrer object, their URLs, the view's start and end times and a view
 * count.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Log
{
    [Table("UNDA_Log_Obj_View")]
    public class LogObjView
    {

        [Column("UNDA_Log_Obj_View_id")]
        public int UNDA_Log_Obj_View_id { get; set; }

        [Column("fk_CORE_Log_Session_id")]
        public int? fk_CORE_Log_Session_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int? fk_CORE_Code_Language_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id")]
        public int? fk_UNDA_Data_Obj_id { get; set; }

        /// <summary>
        /// The referrer object id, paired with Url_Referrer below; both are nullable.
        /// </summary>
        [Column("fk_UNDA_Data_Obj_id_Referrer")]
        public int? fk_UNDA_Data_Obj_id_Referrer { get; set; }

        [Column("fk_UNDA_Log_Obj_Info_id")]
        public int? fk_UNDA_Log_Obj_Info_id { get; set; }

        [Column("Url")]
        public string Url { get; set; }

        [Column("Url_Referrer")]
        public string Url_Referrer { get; set; }

        /// <summary>
        /// The start and end are separate nullable dates, so a row may carry a start without an
        /// end.
        /// </summary>
        [Column("Date_StartView")]
        public DateTime? Date_StartView { get; set; }

        [Column("Date_EndView")]
        public DateTime? Date_EndView { get; set; }

        /// <summary>
        /// Nullable, so an unset count reads null rather than 0.
        /// </summary>
        [Column("ViewCount")]
        public int? ViewCount { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
    }
}
