/*
 * Maps rows of table UNDA_Base_ContentProp_Detail onto this class through data-annotation
 * attributes. A row links a structure id to a field id and carries settings for that field:
 * mandatory and date-and-time flags, a maximum count of values, a default value, and position and
 * row number. It also has active and hide flags and audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Detail")]
    public class BaseContentPropDetail
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Detail_id")]
        public int UNDA_Base_ContentProp_Detail_id { get; set; }

        /// <summary>
        /// Named after the key column of BaseContentPropStructure, whose name in turn points on to
        /// BaseContentPropBasic.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Structure_id")]
        public int fk_UNDA_Base_ContentProp_Structure_id { get; set; }

        [Column("fk_UNDA_Code_ContentPropField_id")]
        public int fk_UNDA_Code_ContentPropField_id { get; set; }


        [Column("Mandatory")]
        public bool? Mandatory { get; set; }

        [Column("DateAndTime")]
        public bool? DateAndTime { get; set; }

        /// <summary>
        /// Nullable and unchecked in this class: it accepts null, zero or negative counts as given.
        /// </summary>
        [Column("MaxNumberOfValues")]
        public int? MaxNumberOfValues { get; set; }

        /// <summary>
        /// Stored as a plain string whatever the field's kind. Nothing in this class parses it or
        /// checks it against MaxNumberOfValues or DateAndTime.
        /// </summary>
        [Column("DefaultValue")]
        public string DefaultValue { get; set; }

        /// <summary>
        /// Position and RowNumber are both nullable. Nothing here makes them unique or keeps them
        /// in sequence across the details of one structure.
        /// </summary>
        [Column("Position")]
        public int? Position { get; set; }

        [Column("RowNumber")]
        public int? RowNumber { get; set; }


        [Column("Active")]
        public bool? Active { get; set; }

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
