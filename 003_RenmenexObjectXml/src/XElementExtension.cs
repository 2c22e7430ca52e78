/*
 * Builds model objects from XML elements, each parser reading one element's attributes and, for
 * objects and properties, a few child elements. Required attributes are read directly, so a
 * missing one throws; optional ones default to 0, empty text or null. ParseLanguage and
 * ParsePageObj use XAttribute's explicit int conversion, which throws ArgumentNullException for a
 * missing attribute instead of a NullReferenceException.
 */
using System;
using System.Xml.Linq;

namespace Renmenex.ObjectXml
{
    public static class XElementExtension
    {
        public static Obj ParseObj(this XElement xElem)
        {
            // id, objname and obj_class_id are required; caption prefers a <caption> child element
            // and otherwise needs the caption attribute. isChanged must read true or false in any
            // case when present, and last_user is kept as text in Modifier, not in last_user.
            var o = new Obj
            {
                obj_id = int.Parse(xElem.Attribute("id").Value),
                objname = xElem.Attribute("objname").Value,
                obj_class_id = int.Parse(xElem.Attribute("obj_class_id").Value),
                container_type = xElem.Attribute("container_type") != null ? int.Parse(xElem.Attribute("container_type").Value) : 0,
                caption = xElem.Element("caption") != null ? xElem.Element("caption").Value : xElem.Attribute("caption").Value,
                status_obj = xElem.Attribute("status_obj") != null ? int.Parse(xElem.Attribute("status_obj").Value) : 0,
                Position = xElem.Attribute("position") != null ? int.Parse(xElem.Attribute("position").Value) : 0,
                IsChanged = xElem.Attribute("isChanged") != null && bool.Parse(xElem.Attribute("isChanged").Value),
                Modifier =
                    xElem.Attribute("last_user") != null
                    ? xElem.Attribute("last_user").Value
                    : "",
                XNew = xElem.Attribute("x_new") != null ? int.Parse(xElem.Attribute("x_new").Value) : 0
            };

            // An unparsable modified value is ignored, leaving LastModified null.
            if (xElem.Attribute("modified") != null)
            {
                DateTime  dt;
                if (DateTime.TryParse(xElem.Attribute("modified").Value, out dt))
                {
                    o.LastModified = dt;
                }
            }

            return o;
        }

        public static Obj_Relation ParseObjRelation(this XElement x)
        {
            // All six attributes are required; obj_relations_id is left at 0.
            return new Obj_Relation
            {
                child_obj_id = int.Parse(x.Attribute("child_obj_id").Value),
                parent_obj_id = int.Parse(x.Attribute("parent_obj_id").Value),
                position = int.Parse(x.Attribute("position").Value),
                mode = int.Parse(x.Attribute("mode").Value),
                type = int.Parse(x.Attribute("type").Value),

                status = int.Parse(x.Attribute("status").Value)
            };
        }

        public static Obj_Prop_Value ParseProp(this XElement x)
        {
            // Missing value or longvalue elements become empty strings; obj_id, obj_prop_field_id
            // and language_id are required, and the element's id is not read.
            var objPropValue = new Obj_Prop_Value
            {
                obj_id = int.Parse(x.Attribute("obj_id").Value),
                obj_prop_field_id = int.Parse(x.Attribute("obj_prop_field_id").Value),
                value = x.Element("value") != null ? x.Element("value").Value : "",
                longvalue = x.Element("longvalue") != null ? x.Element("longvalue").Value : "",
                language_id = int.Parse(x.Attribute("language_id").Value)
            };

            DateTime dt;
            // x_modified is set only when the attribute exists, is non-empty and parses as a date.
            if (x.Attribute("x_modified") != null && !string.IsNullOrEmpty(x.Attribute("x_modified").Value)
                && DateTime.TryParse(x.Attribute("x_modified").Value, out dt))
            {
                objPropValue.x_modified = dt;
            }
            return objPropValue;
        }

        public static Obj_Language ParseLanguage(this XElement x)
        {
            // Every attribute is required here; the int conversion also throws FormatException on
            // non-numeric text.
            return new Obj_Language
            {
                obj_language_id = (int) x.Attribute("id"),
                obj_id = (int) x.Attribute("obj_id"),
                language_id = (int) x.Attribute("language_id"),
                publish = (int) x.Attribute("publish"),
                publishaschild = (int) x.Attribute("publishaschild"),
                mode = (int)x.Attribute("mode")
            };
        }

        public static PageObj ParsePageObj(this XElement x)
        {
            // The name attribute is objName with a capital N, unlike objname in <obj> elements,
            // and XML names are case-sensitive.
            return new PageObj
                   {
                       obj_id = (int) x.Attribute("id"),
                       ObjName = x.Attribute("objName").Value,
                       level = (int) x.Attribute("level"),
                       obj_class_id = (int) x.Attribute("obj_class_id"),
                       status = (int) x.Attribute("status"),
                       type = (int) x.Attribute("type"),
                       parent_id = (int) x.Attribute("parent_id")
                   };
        }
    }
}
