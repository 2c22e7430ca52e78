/*
 * Carries the criteria for a duplicate-content check: client, language, an appointment window
 * whose bounds may be null, a content name and a meeting place.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class CheckDuplicateContentPropertyCommand
    {
        public int ClientId { get; set; }
        public int LanguageId { get; set; }
        public DateTime? DateAppointmentFrom { get; set; }
        public DateTime? DateAppointmentTo { get; set; }
        public string ContentName { get; set; }
        public int MeetingPlaceId { get; set; }
    }
}
