/*
 * Asks for one basic property by id in a given language.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetPropertyBasicByIdCommand
    {
        public int PropertyBasicId { get; set; }

        public int LanguageId { get; set; }
    }
}
