/*
 * Carries the parameters for copying content properties from a source object to a destination
 * object: client and contact ids, object ids, a destination class, source and destination
 * definition values, parent ids, and one Set flag for each property group, plus lock and
 * default-name options. The parameterless constructor sets the defaults. The seven-argument
 * constructor chains to it first and only then overwrites the ids, class and definition values it
 * receives, so anything it does not take keeps its default.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class CopyContentPropertyCommand
    {
        /// <summary>
        /// Every flag starts false and every listed id starts at 0, except DestinationClassId,
        /// which starts at 3. ContactId, the object ids and the parent ids are not assigned here
        /// and keep the int default 0, and DefaultContentName stays null.
        /// </summary>
        public CopyContentPropertyCommand()
        {
            ClientId = 0;
            SourceDefinitionValue = 0;
            DestinationDefinitionValue = 0;
            DestinationClassId = 3;
            SetTitle = false;
            SetAppointment = false;
            SetAuthor = false;
            SetDossiers = false;
            SetOrigin = false;
            SetProjects = false;
            SetPublisher = false;
            SetResponsible = false;
            SetTags = false;
            SetThemes = false;
            SetType = false;
            SetAccess = false;
            SetCurrentContactAsAuthor = false;
            SetCurrentContactAsOwner = false;
            SetCurrentContactAsVisitor = false;
            SourcePropertyBasicId = 0;
            IsLock = false;
        }

        /// <summary>
        /// Because this constructor runs the default one first, the Set flags,
        /// SourcePropertyBasicId and IsLock keep their defaults; for example, passing
        /// destinationClassId 5 replaces the default 3.
        /// </summary>
        public CopyContentPropertyCommand(int clientId, int contactId, int sourceObjId, int destinationObjId, int destinationClassId, int sourceDefinitionValue, int destinationDefinitionValue)
            : this()
        {
            ClientId = clientId;
            ContactId = contactId;
            SourceObjId = sourceObjId;
            DestinationObjId = destinationObjId;
            DestinationClassId = destinationClassId;
            SourceDefinitionValue = sourceDefinitionValue;
            DestinationDefinitionValue = destinationDefinitionValue;
        }

        public int ClientId { get; set; }
        public int ContactId { get; set; }
        public int SourceObjId { get; set; }
        public int DestinationObjId { get; set; }
        public int DestinationClassId { get; set; }

        /// <summary>
        /// Map with ClassId/DefinitionValue, use to copy content 
        /// </summary>
        public int SourceDefinitionValue { get; set; }
        /// <summary>
        /// Map with ClassId/DefinitionValue, use to copy content 
        /// </summary>
        public int DestinationDefinitionValue { get; set; }

        /// <summary>
        /// Neither constructor sets these, so assign them directly or they stay 0.
        /// </summary>
        public int SourceParentId { get; set; }
        public int DestinationParentId { get; set; }

        public bool SetTitle { get; set; }
        public bool SetAppointment { get; set; }
        public bool SetAuthor { get; set; }
        public bool SetDossiers { get; set; }
        public bool SetOrigin { get; set; }
        public bool SetProjects { get; set; }
        public bool SetPublisher { get; set; }
        public bool SetResponsible { get; set; }
        public bool SetTags { get; set; }
        public bool SetThemes { get; set; }
        public bool SetType { get; set; }
        public bool SetAccess { get; set; }
        public bool SetCurrentContactAsAuthor { get; set; }
        public bool SetCurrentContactAsOwner { get; set; }
        public bool SetCurrentContactAsVisitor { get; set; }
        public int SourcePropertyBasicId { get; set; }
        public bool IsLock { get; set; }
        public string DefaultContentName { get; set; }
    }
}
