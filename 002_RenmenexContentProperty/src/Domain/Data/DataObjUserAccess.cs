/*
 * Maps one row of UNDA_Data_Obj_UserAccess. It holds client, contact and object ids as three
 * non-nullable ints, and records four actions, each as a nullable flag paired with a nullable
 * date. The class has no XmlElement attributes, so unlike the ObjContent classes, any
 * XmlSerializer output uses the property names.
 */
using System.ComponentModel.DataAnnotations.Schema;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_Obj_UserAccess")]
    public class DataObjUserAccess
    {
        [Column("UNDA_Data_Obj_UserAccess_id")]
        public int UNDA_Data_Obj_UserAccess_id { get; set; }
        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
        [Column("fk_CONT_Data_Contact_id")]
        public int fk_CONT_Data_Contact_id { get; set; }
        [Column("fk_UNDA_Data_Obj_id")]
        public int fk_UNDA_Data_Obj_id { get; set; }
        /// <summary>
        /// Each flag and its date are separate columns, so nothing here keeps them in step: Load
        /// can be true while Date_Load is null, or the reverse.
        /// </summary>
        [Column("Load")]
        public bool? Load { get; set; }
        [Column("Date_Load")]
        public System.DateTime? Date_Load { get; set; }
        [Column("View")]
        public bool? View { get; set; }
        [Column("Date_View")]
        public System.DateTime? Date_View { get; set; }
        [Column("Download")]
        public bool? Download { get; set; }
        [Column("Date_Download")]
        public System.DateTime? Date_Download { get; set; }
        [Column("Confirmed")]
        public bool? Confirmed { get; set; }
        [Column("Date_Confirmed")]
        public System.DateTime? Date_Confirmed { get; set; }
        [Column("Hide")]
        public bool? Hide { get; set; }
        [Column("Date_Created")]
        public System.DateTime? Date_Created { get; set; }
        [Column("UserID_Created")]
        public int? UserID_Created { get; set; }
        [Column("Date_Modified")]
        public System.DateTime? Date_Modified { get; set; }
        [Column("UserID_Modified")]
        public int? UserID_Modified { get; set; }
    }
}
