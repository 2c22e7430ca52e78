/*
 * Query parameters for base content properties, scoped to a client, a contact, a language and a
 * web object.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetBaseContentPropertyCommand
    {
        /// <summary>
        /// IsActive starts as true; being bool?, it can also be set to null by a caller.
        /// </summary>
        public GetBaseContentPropertyCommand()
        {
            IsActive = true;
        }

        public int ClientId { get; set; }

        public int ContactId { get; set; }

        public int LanguageId { get; set; }

        public int ObjWebId { get; set; }

        public bool? IsActive { get; set; }
    }
}
