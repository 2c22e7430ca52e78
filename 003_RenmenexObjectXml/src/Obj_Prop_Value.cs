/*
 * One property value of an object for a field id and language; longvalue is written to XML only
 * for field 1, and x_modified stays null unless parsed.
 */
using System;
using System.Xml;
using System.Xml.Serialization;

namespace Renmenex.ObjectXml
{
    public class Obj_Prop_Value
    {
        [XmlAttribute("obj_prop_value_id")]
        public int obj_prop_value_id { get; set; }

        public int obj_id { get; set; }
        public int obj_prop_field_id { get; set; }
        public string value { get; set; }
        public string longvalue { get; set; }
        public int language_id { get; set; }

        public int valuelookup { get; set; }

        public DateTime? x_modified { get; set; }
    }
}
