/*
 * A parent-to-child link between two objects with status, position, mode and type; XML round trips
 * through ToXElement and ParseObjRelation drop obj_relations_id.
 */
using System.Xml;
using System.Xml.Serialization;

namespace Renmenex.ObjectXml
{
    public class Obj_Relation
    {
        [XmlAttribute("obj_relations_id")]
        public int obj_relations_id { get; set; }
        public int parent_obj_id { get; set; }
        public int child_obj_id { get; set; }

        public int status { get; set; }
        public int position { get; set; }
        public int mode { get; set; }
        public int type { get; set; }

    }
}
