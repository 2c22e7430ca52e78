/*
 * Writes an Obj_Relation as an <obj_relation> element whose attribute names match those
 * ParseObjRelation requires.
 */
using System.Xml.Linq;

namespace Renmenex.ObjectXml
{
    public static class ObjRelationExtension
    {
        public static XElement ToXElement(this Obj_Relation rel, bool isNew = false)
        {
            var relXml = new XElement("obj_relation");

            // obj_relations_id is not written; the id is always 0, and x_new=1 marks relations
            // flagged as new.
            relXml.SetAttributeValue("id", 0);
            relXml.SetAttributeValue("parent_obj_id", rel.parent_obj_id);
            relXml.SetAttributeValue("child_obj_id", rel.child_obj_id);
            relXml.SetAttributeValue("status", rel.status);
            relXml.SetAttributeValue("position", rel.position);
            relXml.SetAttributeValue("mode", rel.mode);
            relXml.SetAttributeValue("type", rel.type);

            if (isNew) relXml.SetAttributeValue("x_new", 1);

            return relXml;
        }
    }
}
