/*
 * Maps rows of table UNDA_Base_ContentProjects_Lang onto this class through data-annotation
 * attributes: Table names the table, each Column names the column behind a property, and Key marks
 * the primary key. Each row holds a project name against two integer ids,
 * fk_UNDA_Base_ContentProjects_id and fk_CORE_Code_Language_id, together with a hide flag and
 * created and modified audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProjects_Lang")]
    public class BaseContentProjectsLang
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProjects_Lang_id")]
        public int UNDA_Base_ContentProjects_Lang_id { get; set; } 

        [Column("fk_UNDA_Base_ContentProjects_id")]
        public int fk_UNDA_Base_ContentProjects_id { get; set; }

        /// <summary>
        /// This id and the project id above are non-nullable ints, so an instance built without
        /// setting them holds 0, not null.
        /// </summary>
        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }


        [Column("ProjectName")]
        public string ProjectName { get; set; } 

        [Column("Hide")]
        public bool? Hide { get; set; }

        [Column("Date_Created" )]
        public DateTime? Date_Created { get; set; }

        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }

        [Column("Date_Modified")]
        public DateTime? Date_Modified { get; set; }

        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }

    }
}
