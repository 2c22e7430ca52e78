/*
 * Carries one stored property value of a content item: its text, an optional content type and
 * login role, flags, and access rights.
 */
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Data;
using Newtonsoft.Json;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentPropertyValueDto
    {
        public int Id { get; set; }
        public string ContentValue { get; set; }
        public PropertyContentType? PropertyContentType { get; set; }
        public LoginRole? ContactLoginRole { get; set; }
        public bool IsDefault { get; set; }
        public string AccessRights { get; set; }
        public int DetailDefaultValuesId { get; set; }
        public bool IsLock { get; set; }

        /// <summary>
        /// Builds "Id:type" from the id and the numeric enum value, using 0 when
        /// PropertyContentType is null. For example, Id 12 with no type gives "12:0", and Id 12
        /// whose type casts to 3 gives "12:3".
        /// </summary>
        public string CombineContentIds
        {
            get
            {
                var contentTypeValue = PropertyContentType.HasValue ? $"{(int)PropertyContentType.Value}" : "0";
                return $"{Id}:{contentTypeValue}";
            }
        }
    }
}
