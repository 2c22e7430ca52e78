/*
 * Maps one object-info log row to the UNDA_Log_Obj_Info table through Table and Column attributes.
 * The download, load and view log entities point at its id through their fk_UNDA_Log_Obj_Info_id
 * columns.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Log
{
    [Table("UNDA_Log_Obj_Info")]
    public class LogObjInfo
    {

        [Column("UNDA_Log_Obj_Info_id")]
        public int UNDA_Log_Obj_Info_id { get; set; }

        /// <summary>
        /// Carries a _Created suffix, unlike the fk_CORE_Log_Session_id columns of the other log
        /// tables.
        /// </summary>
        [Column("fk_CORE_Log_Session_id_Created")]
        public int? fk_CORE_Log_Session_id_Created { get; set; }

        [Column("fk_UNDA_Data_Obj_id")]
        public int? fk_UNDA_Data_Obj_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int? fk_CORE_Code_Language_id { get; set; }

        [Column("Filename")]
        public string Filename { get; set; }

        [Column("DateOfFile")]
        public DateTime? DateOfFile { get; set; }

        [Column("Title")]
        public string Title { get; set; }

        /// <summary>
        /// Version sits beside Title and PropertiesVersion beside PropertiesTitle, as two separate
        /// nullable ints.
        /// </summary>
        [Column("Version")]
        public int? Version { get; set; }

        [Column("PropertiesTitle")]
        public string PropertiesTitle { get; set; }

        [Column("PropertiesVersion")]
        public int? PropertiesVersion { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
    }
}
