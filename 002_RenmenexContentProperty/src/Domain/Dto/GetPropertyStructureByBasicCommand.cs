/*
 * Asks for the property structures under one basic property for a content object, with its class,
 * parent object, web object and parent page, for a given client, contact and language.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetPropertyStructureByBasicCommand
    {
        /// <summary>
        /// Defaults are active entries only and no selection definition; callers override them as
        /// needed.
        /// </summary>
        public GetPropertyStructureByBasicCommand()
        {
            IsActive = true;
            IsSelectionDefinition = false;
        }

        public int ClassId { get; set; }
        public int ClientId { get; set; }

        public int PropertyBasicId { get; set; }

        public int ContactId { get; set; }

        public int LanguageId { get; set; }

        public bool IsActive { get; set; }

        public int ObjId { get; set; }

        public int ObjParentId { get; set; }

        public int ObjWebId { get; set; }

        public bool IsSelectionDefinition { get; set; }

        public int ParentPageId { get; set; }
    }
}
