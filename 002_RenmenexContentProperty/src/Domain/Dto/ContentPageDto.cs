/*
 * Carries one content object's id together with its content date, validity window and appointment
 * window, each of which may be null.
 */
using System;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentPageDto
    {
        public int ObjId { get; set; }
        public DateTime? DateContent { get; set; }
        public DateTime? DateValidFrom { get; set; }
        public DateTime? DateValidTo { get; set; }
        public DateTime? DateAppointmentFrom { get; set; }
        public DateTime? DateAppointmentTo { get; set; }

        /// <summary>
        /// Id of the properties record belonging to the object.
        /// </summary>
        public int PropertiesId { get; set; }
    }
}
