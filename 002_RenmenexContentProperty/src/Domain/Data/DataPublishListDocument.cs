/*
 * Holds a document record together with the fk_CORE_Code_Language_id, FileName, FilePath and
 * Legend values that DataPublishListDocumentLang also holds. It has no Table or Column attributes,
 * so only the code that fills it decides where these values come from.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    public class DataPublishListDocument
    {
        public int UNDA_Data_Publish_ListDocument_Id { get; set; }
        public int fk_CORE_Base_Client_id { get; set; }
        public int fk_UNDA_Data_Obj_id_List { get; set; }
        public int fk_UNDA_Data_Obj_Id_Document { get; set; }
        public int UploadOrigin { get; set; }
        public int Version { get; set; }
        public bool UsePdfBrowser { get; set; }
        public string FileType { get; set; }
        public int FileSize { get; set; }
        public DateTime? FileDate { get; set; }
        /// <summary>
        /// These are a plain bool and plain ints, so null cannot be held here: Hide defaults to
        /// false and the user ids default to 0.
        /// </summary>
        public bool Hide { get; set; }
        public DateTime? Date_Created { get; set; }
        public int UserID_Created { get; set; }
        public DateTime? Date_Modified { get; set; }
        public int UserID_Modified { get; set; }

        public int fk_CORE_Code_Language_id { get; set; }
        public string FileName { get; set; }
        public string FilePath { get; set; }
        public string Legend { get; set; }
    }
}
