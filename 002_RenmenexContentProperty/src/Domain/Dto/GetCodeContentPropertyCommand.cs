/*
 * Query parameters for code content properties, scoped to a client, a web object and a language.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetCodeContentPropertyCommand
    {
        /// <summary>
        /// IsActive starts as true and, being nullable, can be cleared to null.
        /// </summary>
        public GetCodeContentPropertyCommand()
        {
            IsActive = true;
        }

        public int ClientId { get; set; }

        public int ObjWebId { get; set; }

        public int LanguageId { get; set; }

        public bool? IsActive { get; set; }
    }
}
