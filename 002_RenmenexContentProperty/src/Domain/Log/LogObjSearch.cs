/*
 * Maps one search log row to UNDA_Log_Obj_Search through Table and Column attributes: session,
 * language, the keyword, the options and the query as free text, plus a hide flag and a creation
 * date.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Log
{
    [Table("UNDA_Log_Obj_Search")]
    public class LogObjSearch
    {

        [Column("UNDA_Log_Obj_Search_id")]
        public int UNDA_Log_Obj_Search_id { get; set; }

        [Column("fk_CORE_Log_Session_id")]
        public int? fk_CORE_Log_Session_id { get; set; }

        [Column("fk_CORE_Code_Language_id")]
        public int? fk_CORE_Code_Language_id { get; set; }

        /// <summary>
        /// Keyword, Options and Query are plain strings, with no length limit declared here.
        /// </summary>
        [Column("Keyword")]
        public string Keyword { get; set; }

        [Column("Options")]
        public string Options { get; set; }

        [Column("Query")]
        public string Query { get; set; }

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created")]
        public DateTime? Date_Created { get; set; }
    }
}
