/*
 * Maps rows of table UNDA_Base_ContentProp_Basic onto this class, with Key on the id and a Column
 * attribute giving each property's column name. A row holds a client id and a web object id,
 * active and hide flags, and created and modified audit fields.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Basic")]
    public class BaseContentPropBasic
    {
        /// <summary>
        /// This key column's name reappears as fk_UNDA_Base_ContentProp_Basic_id in
        /// BaseContentPropBasicLang and BaseContentPropStructure.
        /// </summary>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Basic_id")]
        public int UNDA_Base_ContentProp_Basic_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        [Column("fk_UNDA_Data_Obj_id_Web")]
        public int fk_UNDA_Data_Obj_id_Web { get; set; }


        /// <summary>
        /// Active and Hide are bool?, so each can be true, false or null; code that reads them has
        /// to decide how null is treated.
        /// </summary>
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
