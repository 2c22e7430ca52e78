/*
 * Describes one document published in a list: the ids of the client, list and document, the upload
 * origin, file type, size, date, version, language, name, path and legend, the acting user, and
 * whether a PDF browser is used.
 */
using System;
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class PublishListDocumentDto
    {
        public int ClientId { get; set; }

        public int ObjIdList { get; set; }

        public int ObjIdDocument { get; set; }

        public UploadOrigin UploadOrigin { get; set; }

        public string FileType { get; set; }

        public int FileSize { get; set; }

        public DateTime? FileDate { get; set; }

        public int Version { get; set; }

        public int LanguageId { get; set; }

        public string FileName { get; set; }

        public string FilePath { get; set; }

        public string Legend { get; set; }

        public int UserId { get; set; }

        public bool UsePdfBrowser { get; set; }
    }
}
