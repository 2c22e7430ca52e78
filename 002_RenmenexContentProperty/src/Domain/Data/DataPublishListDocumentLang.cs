/*
 * Holds one language's FileName, FilePath and Legend for a document. Its
 * fk_UNDA_Data_Publish_ListDocument_Id matches DataPublishListDocument's
 * UNDA_Data_Publish_ListDocument_Id by name.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Data
{
    public class DataPublishListDocumentLang
    {
        public int UNDA_Data_Publish_ListDocument_Lang_Id { get; set; }
        public int fk_UNDA_Data_Publish_ListDocument_Id { get; set; }
        public int fk_CORE_Code_Language_id { get; set; }
        public string FileName { get; set; }
        public string FilePath { get; set; }
        public string Legend { get; set; }
        public bool Hide { get; set; }
        /// <summary>
        /// This is a non-nullable DateTime, so an unset value is DateTime.MinValue rather than
        /// null, and the same holds for Date_Modified.
        /// </summary>
        public DateTime Date_Created { get; set; }
        public int UserID_Created { get; set; }
        public DateTime Date_Modified { get; set; }
        public int UserID_Modified { get; set; }
    }
}
