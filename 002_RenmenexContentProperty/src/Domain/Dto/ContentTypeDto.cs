/*
 * Describes one content type entry: its id, an optional type and login role, and an access-rights
 * string.
 */
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentTypeDto
    {
        public int Id { get; set; }
        public PropertyContentType? Type { get; set; }
        public LoginRole? Role { get; set; }
        public string AccessRights { get; set; }
    }
}
