/*
 * Parameters for importing calendar content into a web object. It names the client, meeting place,
 * contact, login group, language, history log, basic property and content properties record, the
 * appointment window and the content name.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ImportCalendarContentCommand
    {
        public int ClientId { get; set; }

        public int ObjWebId { get; set; }

        public int MeetingPlaceId { get; set; }

        public int ContactId { get; set; }

        public int ContactLoginGroupId { get; set; }

        public int LanguageId { get; set; }

        public int HistoryLogId { get; set; }

        public int PropertyBasicId { get; set; }

        public int ContentPropertiesId { get; set; }

        public DateTime? DateAppointmentFrom { get; set; }

        public DateTime? DateAppointmentTo { get; set; }

        public string ContentName { get; set; }
    }
}
