/*
 * Query parameters naming the client and web object for contact logins.
 */
namespace Renmenex.ContentProperty.Domain.Dto
{
    public class GetContactLoginCommand
    {
        public int ClientId { get; set; }

        public int ObjWebId { get; set; }
    }
}
