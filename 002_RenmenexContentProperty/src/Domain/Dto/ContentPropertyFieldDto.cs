/*
 * Describes one content property field by id, display name, FieldKey and FieldType.
 */
using Renmenex.ContentProperty.Domain.Code;


namespace Renmenex.ContentProperty.Domain.Dto
{
    public class ContentPropertyFieldDto
    {
        public int Id { get; set; }
        public string FieldName { get; set; }
        public FieldKey FieldKey { get; set; }
        public FieldType FieldTypeKey { get; set; }
    }
}
