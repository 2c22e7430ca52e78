/*
 * Pairs a content setting's id and FieldKey with its string value.
 */
using Renmenex.ContentProperty.Domain.Code;

namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentSettingsDto
    {
        public int Id { get; set; }
        public FieldKey FieldKey { get; set; }
        public string Value { get; set; }
    }
}
