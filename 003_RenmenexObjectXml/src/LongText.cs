/*
 * Record of one long text value tied to a property value and an object; XmlSerializer writes its
 * id as an attribute.
 */
using System.Xml;
using System.Xml.Serialization;

namespace Renmenex.ObjectXml
{
    public class LongText
    {
        [XmlAttribute("longtext_id")]
        public int longtext_id { get; set; }
        public int obj_prop_value_id { get; set; }
        public int obj_id { get; set; }
        public string value { get; set; }
    }
}
