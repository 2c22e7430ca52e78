/*
 * Asks for one document object by id, on behalf of a contact, within a client and language.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetDocumentByIdCommand
    {
        public int ContactId { get; set; }

        public int ClientId { get; set; }

        public int ObjIdDocument { get; set; }

        public int LanguageId { get; set; }
    }
}
