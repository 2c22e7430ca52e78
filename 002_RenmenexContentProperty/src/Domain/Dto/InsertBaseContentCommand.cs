/*
 * Parameters for inserting base content. It identifies the field, client, web object, page,
 * structure, contact, login group, language and history log, plus the content name and its active
 * and publish flags.
 */
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class InsertBaseContentCommand
    {
        /// <summary>
        /// New content is active and published by default, and ContactLoginGroupId starts at 0
        /// unless the caller sets a group.
        /// </summary>
        public InsertBaseContentCommand()
        {
            Active = true;
            IsPublish = true;
            ContactLoginGroupId = 0;
        }

        public FieldKey FieldKey { get; set; }

        public int ClientId { get; set; }

        public int ObjWebId { get; set; }

        public int ObjPageId { get; set; }

        public string Name { get; set; }

        public bool Active { get; set; }

        public bool IsPublish { get; set; }

        public int StructureId { get; set; }

        public int ContactId { get; set; }

        public int ContactLoginGroupId { get; set; }

        public int LanguageId { get; set; }

        public bool IsSelectionDefinition { get; set; }

        public int HistoryLogId { get; set; }
    }
}
