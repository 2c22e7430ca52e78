/*
 * Maps rows of table UNDA_Base_ContentProp_Structure_Access onto this class through
 * data-annotation attributes. Each row ties a client id and a structure id to a possible group,
 * login or role id, and holds an isOwner flag, a hide flag and audit fields. Its key column name
 * reappears in BaseContentPropStructureAccessRights.
 */
using Renmenex.ContentProperty.Domain.Attribute;
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Base
{
    [Table("UNDA_Base_ContentProp_Structure_Access")]
    public class BaseContentPropStructureAccess
    {
        [Key]
        [AutoIncrement]
        [Column("UNDA_Base_ContentProp_Structure_Access_id")]
        public int UNDA_Base_ContentProp_Structure_Access_id { get; set; }

        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }

        /// <summary>
        /// Named after the key column of BaseContentPropStructure.
        /// </summary>
        [Column("fk_UNDA_Base_ContentProp_Structure_id")]
        public int fk_UNDA_Base_ContentProp_Structure_id { get; set; }

        /// <summary>
        /// The group, login and role ids are all int?. This class does not require any one of them,
        /// so a row may have one, several or none set.
        /// </summary>
        [Column("fk_CONT_Base_ContactLogin_Group_id")]
        public int? fk_CONT_Base_ContactLogin_Group_id { get; set; }

        [Column("fk_CONT_Data_ContactLogin_Id")]
        public int? fk_CONT_Data_ContactLogin_Id { get; set; }

        [Column("fk_UNDA_Base_ContactLoginRole_id")]
        public int? fk_UNDA_Base_ContactLoginRole_id { get; set; }


        /// <summary>
        /// A nullable flag: null is a third state distinct from false.
        /// </summary>
        [Column("isOwner")]
        public bool? isOwner { get; set; }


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
