/*
 * Query parameters naming the client and language for contacts.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetContactCommand
    {
        public int ClientId { get; set; }

        public int LanguageId { get; set; }
    }
}
