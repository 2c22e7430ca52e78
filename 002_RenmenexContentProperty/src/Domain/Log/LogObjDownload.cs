/*
 * Maps one download log row to the UNDA_Log_Obj_Download table through data-annotation Table and
 * Column attributes. Each Column name matches its property name exactly, and every column except
 * the row id is nullable.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Log
{
    [Table("UNDA_Log_Obj_Download")]
    public class LogObjDownload
    {
       
        [Column("UNDA_Log_Obj_Download_id")]
        public int UNDA_Log_Obj_Download_id { get; set; }

        [Column("fk_CORE_Log_Session_id")]
        public int? fk_CORE_Log_Session_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int? fk_CORE_Code_Language_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id")]
        public int? fk_UNDA_Data_Obj_id { get; set; }

        /// <summary>
        /// Links to a row of UNDA_Log_Obj_Info, the table that LogObjInfo maps, by its id.
        /// </summary>
        [Column("fk_UNDA_Log_Obj_Info_id")]
        public int? fk_UNDA_Log_Obj_Info_id { get; set; }

        [Column("Date_Download")]
        public DateTime? Date_Download { get; set; }

        /// <summary>
        /// Nullable, so an unset count reads null rather than 0.
        /// </summary>
        [Column("DownloadCount")]
        public int? DownloadCount { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
    }
}
