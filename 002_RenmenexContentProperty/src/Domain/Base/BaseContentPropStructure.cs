/*
 * Maps rows of table UNDA_Base_ContentProp_Structure onto this class through data-annotation
 * attributes. A row hangs under a basic content-property id and carries layout numbers (column,
 * column width by percent and position), active and hide flags, and audit fields. Its key column
 * name is what the detail, access and lang classes refer to.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Structure")]
    public class BaseContentPropStructure
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Structure_id")]
        public int UNDA_Base_ContentProp_Structure_id { get; set; }

        /// <summary>
        /// Named after the key column of BaseContentPropBasic.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Basic_id")]
        public int fk_UNDA_Base_ContentProp_Basic_id { get; set; }


        [Column("Column")]
        public int? Column { get; set; }

        /// <summary>
        /// Accepts any int or null. No 0 to 100 bound and no check that the widths sum to a total
        /// is done here.
        /// </summary>
        [Column("ColumnWidthbyPercent")]
        public int? ColumnWidthbyPercent { get; set; }

        [Column("Position")]
        public int? Position { get; set; }


        [Column("Active")]
        public bool? Active { get; set; }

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
    }
}
