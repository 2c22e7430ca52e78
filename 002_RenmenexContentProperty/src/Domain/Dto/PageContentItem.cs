/*
 * Holds one content item prepared for display in a page list. It has ids, texts, author and
 * taxonomy strings, status, classification, priority, appointment and to-do data, and lifecycle
 * flags. A few computed properties turn raw values into display text: CSS class names for
 * highlighted or orphaned items, and formatted dates that print "-" when a date is missing. The
 * two format strings are public mutable fields, so a caller can change them per item before
 * reading the text properties. All the other members are plain storage.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class PageContentItem
    {
        /// <summary>
        /// Format used for the appointment times: two-digit day, month, four-digit year, then
        /// 24-hour hours and minutes.
        /// </summary>
        public string DateTimeFormat = "dd.MM.yyyy HH:mm";
        /// <summary>
        /// Date-only format used for the validity window.
        /// </summary>
        public string DateFormat = "dd.MM.yyyy";
        public int ObjId { get; set; }
        public string Title { get; set; }
        public string ShortDesc { get; set; }
        public string Desc { get; set; }
        public string Author { get; set; }
        public DateTime PublishDate { get; set; }
        public bool IsHighlight { get; set; }
        /// <summary>
        /// "highlight" when IsHighlight is set, otherwise an empty string, so the value can go
        /// straight into a class attribute.
        /// </summary>
        public string HighlightClass
        {
            get
            {
                return IsHighlight ? "highlight" : "";
            }
        }

        public bool IsOrphaned { get; set; }
        /// <summary>
        /// "orphaned" when IsOrphaned is set, otherwise an empty string.
        /// </summary>
        public string OrphanedClass
        {
            get
            {
                return IsOrphaned ? "orphaned" : "";
            }
        }
        public string PageName { get; set; }
        public string PageStatus { get; set; }
        public DateTime? DateValidFrom { get; set; }
        /// <summary>
        /// Formats with DateFormat under the current culture, since no format provider is passed,
        /// and gives "-" when DateValidFrom is null.
        /// </summary>
        public string DateValidFromText => DateValidFrom.HasValue ? DateValidFrom.Value.ToString(DateFormat) : "-";
        public DateTime? DateValidTo { get; set; }
        /// <summary>
        /// Same rule as DateValidFromText: DateFormat when a value is present, "-" when null.
        /// </summary>
        public string DateValidToText => DateValidTo.HasValue ? DateValidTo.Value.ToString(DateFormat) : "-";
        public DateTime? DateAppointmentFrom { get; set; }
        /// <summary>
        /// Uses the longer DateTimeFormat so the appointment time of day is shown; "-" when null.
        /// </summary>
        public string DateAppointmentFromText => DateAppointmentFrom.HasValue ? DateAppointmentFrom.Value.ToString(DateTimeFormat) : "-";
        public DateTime? DateAppointmentTo { get; set; }
        /// <summary>
        /// Same rule as DateAppointmentFromText, applied to the end of the appointment.
        /// </summary>
        public string DateAppointmentToText => DateAppointmentTo.HasValue ? DateAppointmentTo.Value.ToString(DateTimeFormat) : "-";
        public string AuthorContacts { get; set; }
        public string Authors { get; set; }
        public string Dossiers { get; set; }
        public string Projects { get; set; }
        public string Tags { get; set; }
        public string Themes { get; set; }
        public string Types { get; set; }
        public string MeetingPlaces { get; set; }
        public string Origins { get; set; }
        public int FilesId { get; set; }
        public int ImagesId { get; set; }
        public int ContentStatusId { get; set; }
        public string ContentStatus { get; set; }
        public int EditorContentStatusId { get; set; }
        public string EditorContentStatus { get; set; }
        public int ContentClassificationId { get; set; }
        public string Classification { get; set; }
        public int ContentPriorityId { get; set; }
        public string PriorityName { get; set; }
        public DateTime? DatePropertyCreate { get; set; }
        public DateTime? DatePropertyLastModify { get; set; }
        /// <summary>
        /// Kept separate from DatePropertyLastModify; no code here fills either of them.
        /// </summary>
        public DateTime? DatePropertyLastModifyDisplay { get; set; }
        public DateTime? DateContent { get; set; }
        public int AppointmentTypeId { get; set; }
        public string AppointmentType { get; set; }
        public int AppointmentInvitationTypeId { get; set; }
        public string InvitationType { get; set; }
        public DateTime? DateToDoBegin { get; set; }
        public DateTime? DateToDoEnd { get; set; }
        public bool SwitchToDoClosed { get; set; }
        public DateTime? DateToDoClosed { get; set; }
        public int UserIdClosed { get; set; }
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
    }
}
