/*
 * Saves one language's texts for a content properties record: name, title, introduction and
 * introduction image, with history log and contact.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class SaveContentPropertyLanguageCommand
    {
        public int ContentPropertiesId { get; set; }

        public int LanguageId { get; set; }

        public string ContentName { get; set; }

        public string ContentTitle { get; set; }

        public string ContentIntroduction { get; set; }

        public int ImageIdIntroduction { get; set; }

        public int HistoryLogId { get; set; }

        public int ContactId { get; set; }
    }
}
