/*
 * Carries one property edit: the object, new value, language, class, field type, and property
 * field id and name.
 */
namespace Renmenex.ObjectXml
{
    public class ObjectChangeDto
    {
        public int ObjId { get; set; }
        public string Val { get; set; }
        public int LangId { get; set; }
        public int ClassId { get; set; }
        public int FieldTypeId { get; set; }
        public int PropFieldId { get; set; }
        public string PropName { get; set; }
    }
}
