/*
 * Holds every list that makes up one object's full content properties, so XmlService can write it
 * to an XML file and read it back as one unit. The Properties rows are the parents.
 * CleanUpBySelection trims every other list, except Accesses and AccessRights, by its key back to
 * a Properties row.
 */
using Renmenex.ContentProperty.Domain.Data;
using System.Collections.Generic;

namespace Renmenex.ContentProperty.Services.Dto
{
    public class ObjFullPropertyDto
    {
        /// <summary>
        /// XmlService treats the whole DTO as empty when this list is null or has no rows. On save,
        /// the first row's fk_UNDA_Data_Obj_id picks the XML file name.
        /// </summary>
        public List<DataObjContentProperties> Properties { get; set; }
        public List<DataObjContentPropertiesLang> PropertiesLangs { get; set; }
        public List<DataObjContentAppointmentInvited> AppointmentInviteds { get; set; }
        public List<DataObjContentAppointmentOptional> AppointmentOptionals { get; set; }
        public List<DataObjContentAuthor> Authors { get; set; }
        public List<DataObjContentDossiers> Dossiers { get; set; }
        public List<DataObjContentOrigin> Origins { get; set; }
        public List<DataObjContentProjects> Projects { get; set; }
        public List<DataObjContentPublisher> Publishers { get; set; }
        public List<DataObjContentResponsible> Responsibles { get; set; }
        public List<DataObjContentTags> Tags { get; set; }
        public List<DataObjContentThemes> Themes { get; set; }
        public List<DataObjContentType> Types { get; set; }
        public List<DataObjAccess> Accesses { get; set; }
        public List<DataObjAccessRights> AccessRights { get; set; }
        public List<DataObjContentMeetingPlace> MeetingPlaces { get; set; }

    }
}
