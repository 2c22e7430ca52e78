/*
 * Holds one label text for a given key and language id.
 */
namespace Renmenex.ContentProperty.Domain.Label
{
    public class LabelDto
    {
        public string LabelKey { get; set; }
        public int LanguageId { get; set; }
        public string Label { get; set; }
    }
}
