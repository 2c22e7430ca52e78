/*
 * Asks for property values of a content object and its file and image records, within a web object
 * and a language.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetContentPropertyValueCommand
    {
        public GetContentPropertyValueCommand()
        {
            // Starts false, so the request is treated as a selection definition only when the
            // caller sets it.
            IsSelectionDefinition = false;
        }

        public int ClientId { get; set; }

        public int ObjId { get; set; }

        public int FilesId { get; set; }

        public int ImagesId { get; set; }

        public int ObjWebId { get; set; }

        public int LanguageId { get; set; }

        public bool IsSelectionDefinition { get; set; }
    }
}
