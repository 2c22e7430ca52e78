/*
 * Holds one content object's stored values: ids for files, images, status, classification,
 * priority, appointment type and author, several nullable date pairs, delete and archive switches,
 * a version and text fields.
 */
using Renmenex.ContentProperty.Domain.Code;
using System;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentObjValueDto
    {
        /// <summary>
        /// The int fields read 0 when unset, while the DateTime? fields read null.
        /// </summary>
        public int Id { get; set; }
        public int ObjId { get; set; }
        public int FilesId { get; set; }

        public int ImagesId { get; set; }

        public int ContentStatusId { get; set; }

        public int EditorContentStatusId { get; set; }

        public int ContentClassificationId { get; set; }

        public int ContentPriorityId { get; set; }

        /// <summary>
        /// Create, last-modify and a separate display last-modify date are kept as three fields, so
        /// one can change without the others.
        /// </summary>
        public DateTime? DatePropertyCreate { get; set; }
        public DateTime? DatePropertyLastModify { get; set; }
        public DateTime? DatePropertyLastModifyDisplay { get; set; }

        public DateTime? DateContent { get; set; }

        public DateTime? DateValidFrom { get; set; }
        public DateTime? DateValidTo { get; set; }

        /// <summary>
        /// The same appointment pair that CheckDuplicateContentPropertyCommand carries; either
        /// bound may be null.
        /// </summary>
        public DateTime? DateAppointmentFrom { get; set; }
        public DateTime? DateAppointmentTo { get; set; }

        public DateTime? DateArchive { get; set; }

        public int AppointmentTypeId { get; set; }

        public int AppointmentInvitationTypeId { get; set; }

        public DateTime? DateToDoBegin { get; set; }

        public DateTime? DateToDoEnd { get; set; }

        public bool SwitchToDoClosed { get; set; }

        public DateTime? DateToDoClosed { get; set; }

        public int UserIdClosed { get; set; }

        /// <summary>
        /// SwitchDelete and DateDelete are set independently, and the class ties neither to the
        /// other.
        /// </summary>
        public bool SwitchDelete { get; set; }

        public DateTime? DateDelete { get; set; }
        public bool SwitchArchive { get; set; }
        public int Version { get; set; }
        public int ContactLoginIdAuthor { get; set; }
        public string FreeMeetingPlace { get; set; }

        public string ContentName { get; set; }

        public string ContentTitle { get; set; }
        public string ContentIntroduction { get; set; }
        public int ImageIdIntroduction { get; set; }

        public bool DeleteExpired { get; set; }
    }
}
