/*
 * Asks for property details under one property structure for a content object, its files and
 * images, within a client, contact, web object and language.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetPropertyDetailByStructureCommand
    {
        /// <summary>
        /// Defaults: active entries only, and not a selection definition, unless the caller changes
        /// them.
        /// </summary>
        public GetPropertyDetailByStructureCommand()
        {
            IsActive = true;
            IsSelectionDefinition = false;
        }

        public int ClientId { get; set; }

        public int PropertyStructureId { get; set; }

        public int ContactId { get; set; }

        public int LanguageId { get; set; }

        public bool IsActive { get; set; }

        public int ObjId { get; set; }

        public int FilesId { get; set; }

        public int ImagesId { get; set; }

        public int ObjWebId { get; set; }

        public bool IsSelectionDefinition { get; set; }
    }
}
