/*
 * Record linking an object to a language, with mode and publish flags; ParseLanguage fills it from
 * attributes, reading id into obj_language_id.
 */
using System.Xml;
using System.Xml.Serialization;

namespace Renmenex.ObjectXml
{
    public class Obj_Language
    {
        [XmlAttribute("obj_language_id")]
        public int obj_language_id { get; set; }
        public int obj_id { get; set; }
        public int language_id { get; set; }

        public int mode { get; set; }

        public int publish { get; set; }
        public int publishaschild { get; set; }
    }
}
