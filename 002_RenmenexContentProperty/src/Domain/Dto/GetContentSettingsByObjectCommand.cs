/*
 * Asks for a content object's settings by client, object, file and image ids. Without a
 * constructor, IsSelectionDefinition keeps the bool default of false.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetContentSettingsByObjectCommand
    {
        public int  ClientId { get; set; } 

        public int ObjId { get; set; }

        public int FilesId { get; set; }

        public int ImagesId { get; set; }

        public bool IsSelectionDefinition { get; set; }
    }
}
