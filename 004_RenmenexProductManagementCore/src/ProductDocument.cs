/*
 * Downloadable product document whose Url and Extension are derived from FilePath and Filename.
 */
using System;

namespace Renmenex.ProductManagement.Core
{
    public class ProductDocument : BaseModel
    {
        public string Name { get; set; }
        public string Filename { get; set; }
        public string FilePath { get; set; }
        public int FileSize { get; set; }
        /// <summary>
        /// No separator is added, so FilePath must already end with one.
        /// </summary>
        public string Url { get { return FilePath + Filename; } }
        public string Extension
        {
            get
            {
                // "manual.pdf" gives "pdf", while no dot or a leading dot as in ".pdf" gives "". A
                // null Filename throws.
                int index = Filename.LastIndexOf('.');
                if (index <= 0)
                    return "";

                return Filename.Substring(index + 1);
            }
        }
        public string DownloadTypeName { get; set; }
        public int DownloadTypeId { get; set; }
    }
}
