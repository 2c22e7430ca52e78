/*
 * Models a content object with its relations, languages, child containers, fields, property values
 * and editing state. GetProp finds the first entry in Properties with the wanted field id and
 * returns its text or converts it through CommonHelper.To. GetView picks a view name from
 * Common.FieldViews by class id.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Serialization;

namespace Renmenex.ObjectXml
{
    public class Obj
    {
        #region Database

        [XmlAttribute("id")]
        public int obj_id { get; set; }
        public string objname { get; set; }
        public string caption { get; set; }
        public int obj_class_id { get; set; }

        public int last_user { get; set; }

        public DateTime created { get; set; }
        public DateTime modified { get; set; }
        public int status_obj { get; set; }

        public int container_type { get; set; }
        public int Position { get; set; }
        #endregion

        public List<Obj_Relation> Relations { get; set; }
        public List<Obj_Relation> ParentRelations { get; set; }
        public List<Obj_Language> Languages { get; set; }
        public List<Obj> Containers { get; set; }
        public List<Obj> Fields { get; set; }
        public List<Obj_Prop_Value> Properties { get; set; }

        public int RelationMode { get; set; }

        public bool IsContainsImage { get; set; }

        public List<Obj> ObjectSetDataHeader { get; set; }
        public Dictionary<int, List<Obj>> ObjectSetData { get; set; }
        public int ObjectSetMasterId { get; set; }

        public bool IsChanged { get; set; }
        public string Modifier { get; set; }
        public DateTime? LastModified { get; set; }
        public int XNew { get; set; }

        public string GetProp(PropField propField)
        {
            // Only the Value field of Text-class objects is HTML-decoded, so "a &amp; b" comes
            // back as "a & b".
            if (propField == PropField.Value && this.obj_class_id == (int) CuClass.Text)
                return System.Net.WebUtility.HtmlDecode(this.GetProp((int) propField));
            else
                return this.GetProp((int)propField);
        }
        public T GetProp<T>(PropField propField)
        {
            return this.GetProp<T>((int)propField);
        }
        public string GetProp(int propFieldId)
        {
            // A null Properties list falls back to a new Obj_Prop_Value whose value is null, so
            // null is returned; a list lacking the field gives an empty string.
            var prop = this.Properties != null
                ? this.Properties.FirstOrDefault(p => p.obj_prop_field_id == propFieldId)
                : new Obj_Prop_Value();

            return prop != null ? prop.value : "";
        }
        public T GetProp<T>(int propFieldId)
        {
            // A missing field gives default(T), a null Properties list hands a null value to
            // CommonHelper.To, and conversion errors reach the caller.
            var prop = this.Properties != null
                ? this.Properties.FirstOrDefault(p => p.obj_prop_field_id == propFieldId)
                : new Obj_Prop_Value();

            try
            {
                return prop != null ? (T) CommonHelper.To(prop.value, typeof(T)) : default(T);
            }
            catch (Exception)
            {
                throw;
            }
        }

        public string GetView()
        {
            // Image-holding container sets use entry 700; otherwise class 5 gives "_Text" and an
            // id absent from FieldViews gives "_Empty".
            if (obj_class_id == (int)CuClass.ContainerSet && this.IsContainsImage)
                return Common.FieldViews[700];
            else
                return Common.FieldViews.ContainsKey(this.obj_class_id)
                ? Common.FieldViews[this.obj_class_id]
                : "_Empty";
        }
    }
}
