/*
 * Turns an Obj into an <obj> XML element carrying its id, class, status, name and caption;
 * ParseObj reads these attributes back.
 */
using System.Xml.Linq;

namespace Renmenex.ObjectXml
{
    public static class ObjExtension
    {
        public static XElement ToXElement(this Obj obj, bool isNew = false)
        {
            var objXml = new XElement("obj");

            objXml.SetAttributeValue("id", obj.obj_id);
            objXml.SetAttributeValue("obj_class_id", obj.obj_class_id);
            objXml.SetAttributeValue("status_obj", obj.status_obj);
            objXml.SetAttributeValue("objname", obj.objname);
            objXml.SetAttributeValue("caption", obj.caption);
            // level, l0 and position are always written as 0, whatever obj.Position holds; x_new=1
            // is added only when isNew is true.
            objXml.SetAttributeValue("level", 0);
            objXml.SetAttributeValue("l0", 0);
            objXml.SetAttributeValue("position", 0);

            if (isNew) objXml.SetAttributeValue("x_new", 1);

            return objXml;
        }
    }
}
