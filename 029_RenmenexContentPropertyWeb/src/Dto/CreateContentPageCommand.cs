/*
 * Carries the client, contact, template page, parent content list, content property and language
 * ids, plus title and filename, for creating a content page.
 */
namespace Renmenex.ContentProperty.Web.Dto
{
    public class CreateContentPageCommand
    {
        public int ClientId { get; set; }
        public int ContactId { get; set; }
        public int TemplatePageId { get; set; }
        public int ParentContentListId { get; set; }
        public int ContentPropertyId { get; set; }
        public int LanguageId { get; set; }
        public string Title { get; set; }
        public string Filename { get; set; }
    }
}
