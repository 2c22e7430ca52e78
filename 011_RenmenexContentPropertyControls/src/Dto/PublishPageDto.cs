/*
 * Data for one flash-news item, serialized to JSON by Utility.LoadFlashNewsContents.
 */
namespace Renmenex.ContentProperty.Controls.Dto
{
    public class PublishPageDto
    {
        public int PageObjId { get; set; }
        public bool ToView { get; set; }
        public bool ToConfirm { get; set; }
        public string Content { get; set; }
    }
}
