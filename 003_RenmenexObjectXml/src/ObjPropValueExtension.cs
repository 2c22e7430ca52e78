/*
 * Serializes a property value into an <obj_prop_value> element that ParseProp reads back, with the
 * text in a child <value> element.
 */
using System.Xml.Linq;

namespace Renmenex.ObjectXml
{
    public static class ObjPropValueExtension
    {
        public static XElement ToXElement(this Obj_Prop_Value prop, bool isNew = false)
        {
            var propXml = new XElement("obj_prop_value");

            // The id is always written as 0, so obj_prop_value_id is not carried.
            propXml.SetAttributeValue("id", 0);
            propXml.SetAttributeValue("obj_id", prop.obj_id);
            propXml.SetAttributeValue("obj_prop_field_id", prop.obj_prop_field_id);
            propXml.SetAttributeValue("language_id", prop.language_id);

            if (isNew) propXml.SetAttributeValue("x_new", 1);

            // prop.value must not be null, because XElement.Value rejects null; longvalue is added
            // only for field 1 when it is non-empty.
            propXml.Add(new XElement("value") { Value = prop.value });
            if (prop.obj_prop_field_id == 1 && !string.IsNullOrEmpty(prop.longvalue)) // long text
            {
                propXml.Add(new XElement("longvalue") { Value = prop.longvalue });
            }

            return propXml;
        }
    }
}
