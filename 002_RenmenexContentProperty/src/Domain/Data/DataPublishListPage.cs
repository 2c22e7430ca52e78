/*
 * Maps one row of UNDA_Data_Publish_ListPage. Most columns are nullable, so an unset date or user
 * id stays null, while the four fk_ ids are plain ints that default to 0. A few properties carry
 * no Column attribute at all.
 */
using System;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;
using Renmenex.ContentProperty.Domain.Attribute;

namespace Renmenex.ContentProperty.Domain.Data
{
    [Table("UNDA_Data_Publish_ListPage")]
    public class DataPublishListPage
    {
        /// <summary>
        /// This is the key column. It carries the AutoIncrement attribute from
        /// Renmenex.ContentProperty.Domain.Attribute.
        /// </summary>
        [Key]
        [AutoIncrement]
        [Column("UNDA_Data_Publish_ListPage_id")]
        public int UNDA_Data_Publish_ListPage_id { get; set; }
        [Column("fk_CORE_Base_Client_id")]
        public int fk_CORE_Base_Client_id { get; set; }
        [Column("fk_UNDA_Data_Obj_id_List")]
        public int fk_UNDA_Data_Obj_id_List { get; set; }
        [Column("fk_UNDA_Data_Obj_id_Page")]
        public int fk_UNDA_Data_Obj_id_Page { get; set; }
        [Column("fk_CORE_Code_Language_id")]
        public int fk_CORE_Code_Language_id { get; set; }
        [Column("OverviewFilePath")]
        public string OverviewFilePath { get; set; }
        [Column("DetailFilePath")]
        public string DetailFilePath { get; set; }
        [Column("Date_Content")]
        public DateTime? Date_Content { get; set; }
        [Column("Date_ValidFrom")]
        public DateTime? Date_ValidFrom { get; set; }
        /// <summary>
        /// Date_ValidFrom and Date_ValidTo are separate nullable values, so either end of the range
        /// can be absent, and nothing here checks that From comes before To.
        /// </summary>
        [Column("Date_ValidTo")]
        public DateTime? Date_ValidTo { get; set; }
        [Column("Date_AppointmentFrom")]
        public DateTime? Date_AppointmentFrom { get; set; }
        [Column("Date_AppointmentTo")]
        public DateTime? Date_AppointmentTo { get; set; }
        /// <summary>
        /// Content and IsNew sit among the mapped columns but carry no Column attribute, so any
        /// column name for them comes from the mapping code rather than from this class.
        /// </summary>
        public string Content { get; set; }
        public bool IsNew { get; set; }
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

        #region Zusätzliche
        /// <summary>
        /// Title, ToView and ToConfirm also have no Column attribute. As plain bools, ToView and
        /// ToConfirm start as false.
        /// </summary>
        public string Title { get; set; }
        public bool ToView { get; set; }
        public bool ToConfirm { get; set; }
        #endregion Zusätzliche
    }
}
