/*
 * Plain class without mapping attributes, grouping an id, field key, name, description and field
 * type.
 */
namespace Renmenex.ContentProperty.Domain.Code
{
    public class PropertyField
    {
        public int Id { get; set; }
        public FieldKey PropertyFieldKey { get; set; }
        public string PropertyFieldName { get; set; }
        public string Description { get; set; }
        public FieldType FieldTypeKey { get; set; }
    }


}
