/*
 * Query parameters for contact login groups, scoped to a client, a contact, a web object and a
 * language.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetContactLoginGroupCommand
    {
        public GetContactLoginGroupCommand()
        {
            IsActive = true;
        }

        public int ClientId { get; set; }

        public int ContactId { get; set; }

        public int ObjWebId { get; set; }

        public int LanguageId { get; set; }

        /// <summary>
        /// A plain bool, unlike the nullable IsActive of the other query commands, so it is always
        /// true or false; the constructor starts it as true.
        /// </summary>
        public bool IsActive { get; set; }
    }
}
