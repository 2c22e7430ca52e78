/*
 * Carries a content item's id, name, optional LoginRole and lock flag, with no behaviour of its
 * own.
 */
using System.Xml.Serialization;
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Xml
{
    public class ContentXmlDto
    {
        public int ContentId { get; set; }
        public string ContentName { get; set; }

        public LoginRole? Role { get; set; }

        public bool IsLock { get; set; }
    }
}
