/*
 * Wraps an XML document whose root holds list elements (OBJ_LIST, PROP_LIST, REL_LIST, LANG_LIST,
 * META_PAGES) of object, property-value, relation, language and page rows, and reads, edits,
 * copies, renumbers and deletes those rows. Nearly every operation goes through Query or QueryNot,
 * which map a row name to its list through GetList and filter rows by the string value of one
 * attribute. LoadContainers, LoadFields and LoadRelations fill their results into Obj instances
 * for each other, recursing through nested containers. New ids come from a decrementing negative
 * counter kept in a "sequence" element, and removed rows are moved into a "recycleBin" element.
 * Changes stay in memory until Save writes the root to the destination path, which it refuses to
 * do when Readonly is set.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Linq;
using System.Xml.Linq;
using System.Xml.XPath;
using System.Xml.Serialization;

namespace Renmenex.ObjectXml
{
    /// <summary>
    /// Holds one loaded XML tree plus the paths and counters needed to read it, change it and write
    /// it back.
    /// </summary>
    public class XmlObjectService
    {
        /// <summary>
        /// Root element that every query, insert and save works on; Load and the isNew constructor
        /// set it.
        /// </summary>
        private XElement _xml;
        /// <summary>
        /// Only the isNew constructor wraps the root in this document; Load sets _xml alone.
        /// </summary>
        private XDocument _doc;

        /// <summary>
        /// Path Save writes to when it is called without an argument.
        /// </summary>
        private string _dest;
        /// <summary>
        /// Path Load reads from when it is called without an argument; the two-path constructor is
        /// the only one that makes it differ from _dest.
        /// </summary>
        private string _src;

        /// <summary>
        /// Ids of container-set fields that LoadFields has already expanded since the last Load;
        /// Load replaces it with an empty list.
        /// </summary>
        private List<int> _loadedContainerSets; 

        /// <summary>
        /// Only Save checks this flag, so edits still change the in-memory tree while it is set.
        /// </summary>
        public bool Readonly { get; set; }
        /// <summary>
        /// In-memory copy of the "sequence" value; 0 means it has not been read from the tree yet.
        /// </summary>
        private int _objSeq = 0;
        /// <summary>
        /// In-memory copy of the "unique_sequence" value, with the same rule that 0 means not read
        /// yet.
        /// </summary>
        private int _uniqueSeq = 0;

        /// <summary>
        /// Reads the file at once, and later saves go back to the same path.
        /// </summary>
        public XmlObjectService(string src)
        {
            _src = _dest = src;
            Load();

        } 

        /// <summary>
        /// With isNew, starts an empty tree under the given root name without reading the file;
        /// with isNew false nothing is loaded, so Query returns null until Load is called.
        /// </summary>
        public XmlObjectService(string src, bool isNew, string rootName)
        {
            _src = _dest = src;
            if (isNew)
            {
                _xml = new XElement(rootName);
                _doc = new XDocument(_xml);
            }
        }   

        /// <summary>
        /// Reads from src, while Save without an argument writes to dest.
        /// </summary>
        public XmlObjectService(string src, string dest)
        {
            _src = src;
            _dest = dest;
            Load();
        }


        /// <summary>
        /// A null or empty src reloads the remembered path, and a non-empty one becomes the new
        /// remembered source; reloading drops unsaved in-memory changes.
        /// </summary>
        public bool Load(string src = "")
        {
            if (string.IsNullOrEmpty(src)) src = _src;
            else _src = src;

            // XElement.Load throws on a missing or malformed file, so true is only returned after
            // a successful read.
            _xml = XElement.Load(src);
            _loadedContainerSets = new List<int>();
            return true;
        }

        /// <summary>
        /// An empty dest falls back to the path chosen at construction.
        /// </summary>
        public bool Save(string dest = "")
        {
            
            if (Readonly) throw new Exception("XML file load in readonly mode, no modify allow");
            _xml.Save(string.IsNullOrEmpty(dest) ? _dest : dest);
            return true;

        }


        /// <summary>
        /// For each change, writes Val into the first property row of that object whose
        /// obj_prop_field_id is "1"; the change's own field and language are not part of this
        /// lookup. The file is written once, after the whole batch.
        /// </summary>
        public bool SaveValues(List<ObjectChangeDto> changes)
        {
            foreach (var objectChangeDto in changes)
            {
                // Only for batches of one or two changes: a Caption change on a Text object is
                // also copied to the legend of the next object through SaveFileDesc. With three or
                // more changes this copy does not happen.
                if (changes.Count < 3 && objectChangeDto.ClassId == (int) CuClass.Text &&
                    objectChangeDto.PropFieldId == (int) PropField.Caption)
                {
                    SaveFileDesc(objectChangeDto);
                }
                // The field id is compared as the string "1", so a row stored as "01" would not
                // match.
                var prop =
                    Query("obj_prop_value", "obj_id",  objectChangeDto.ObjId.ToString())
                        .FirstOrDefault(
                            x =>
                                x.Attribute("obj_prop_field_id") != null &&
                                x.Attribute("obj_prop_field_id").Value == "1");

                // value holds at most the first 500 characters, and newVal2 keeps the full text
                // for longvalue; for example, a 620-character input gives a 500-character value
                // and a 620-character longvalue.
                string newVal = objectChangeDto.Val;
                string newVal2 = objectChangeDto.Val;
                if (newVal.Length > 500)
                {
                    newVal = newVal.Substring(0, 500);
                }

                // A new row gets id 0, x_new 1 and language 0, and longvalue is only added when
                // the text is longer than 500 characters.
                if (prop == null)
                {
                    prop = new XElement("obj_prop_value");
                    prop.SetAttributeValue("id", "0");
                    prop.SetAttributeValue("x_new", "1");
                    prop.SetAttributeValue("language_id", "0");
                    prop.SetAttributeValue("obj_id", objectChangeDto.ObjId);
                    prop.SetAttributeValue("obj_prop_field_id", "1");
                    var val = new XElement("value", new XCData(newVal));
                    prop.Add(val);

                    if (newVal2.Length > 500)
                    {
                        var val2 = new XElement("longvalue", new XCData(newVal2));
                        prop.Add(val2);
                    }

                    _xml.Element("PROP_LIST").Add(prop);
                }
                else
                {
                    if (prop.Attribute("obj_prop_field_id").Value == "1")
                    {
                        // An existing row is timestamped, and each of value and longvalue is
                        // replaced by a fresh CDATA node only if it is already there; a short row
                        // that grows past 500 characters does not gain a longvalue here.
                        prop.SetAttributeValue("x_modified", DateTime.Now);
                        var old = prop.Element("value");
                        if (old!=null)
                        {
                            old.Remove();
                            old = new XElement("value", new XCData(newVal));
                            prop.Add(old);    
                        }

                        var old2 = prop.Element("longvalue");
                        if (old2 != null)
                        {
                            old2.Remove();
                            old2 = new XElement("longvalue", new XCData(newVal2));
                            prop.Add(old2);
                        }


                    }
                }
            }
            // This saves through Save, so the Readonly check applies.
            Save();

            return true;
        }

        /// <summary>
        /// When the changed object is a Text object named "part_dokumentenliste_desc", the same
        /// text is saved as the Legend property of the object whose id is one higher, in the
        /// change's language; for object 120 the legend goes to object 121.
        /// </summary>
        private void SaveFileDesc(ObjectChangeDto objectChangeDto)
        {
            var objXml = Query("obj", "id", objectChangeDto.ObjId).FirstOrDefault();
            if (objXml != null)
            {
                var obj = objXml.ParseObj();
                if (obj != null)
                {
                    if (obj.obj_class_id == (int) CuClass.Text && obj.objname == "part_dokumentenliste_desc")
                    {
                        // Nothing is written unless an obj row with that next id exists and
                        // parses.
                        var legendObjXml = Query("obj", "id", (obj.obj_id + 1).ToString()).FirstOrDefault();
                        if (legendObjXml != null)
                        {
                            var legendObj = legendObjXml.ParseObj();
                            if (legendObj != null)
                            {
                                SaveProp(objectChangeDto.ObjId + 1, PropField.Legend, objectChangeDto.LangId,
                                    objectChangeDto.Val);

                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Forwards to the integer overload with the enum's numeric value.
        /// </summary>
        public bool SaveProp(int objId, PropField fieldType, int langId, string value)
        {
            return SaveProp(objId, (int)fieldType, langId, value);
        }

        /// <summary>
        /// Sets status_obj to "1" or "0" on the first obj row with this id and stamps x_modified;
        /// returns false when no row exists. Nothing is saved to disk here.
        /// </summary>
        public bool SaveObjStatus(int objId, bool Status)
        {
            var objXml = Query("obj", "id", objId.ToString()).FirstOrDefault();
            if (objXml != null)
            {
                objXml.SetAttributeValue("status_obj", Status ? "1" : "0");
                objXml.SetAttributeValue("x_modified", DateTime.Now);                
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Changes the position on the first relation in which the object is a child, so when an
        /// object has several parents only one relation is updated. Returns false when no relation
        /// exists.
        /// </summary>
        public bool SaveObjPosition(int objId, int position)
        {
            var objXml = Query("obj_relation", "child_obj_id", objId.ToString()).FirstOrDefault();
            if (objXml != null)
            {
                // The explicit int cast throws if the relation has no position attribute.
                var oldPos = (int)objXml.Attribute("position");
                // x_modified is only stamped when the position actually changes.
                if (oldPos!=position)
                {
                    objXml.SetAttributeValue("position", position);
                    objXml.SetAttributeValue("x_modified", DateTime.Now);     
                }
   
            }
            else
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// Updates the first row for this object that matches both language and field and has a
        /// value child; when none matches, it appends a new row. It returns true either way, and it
        /// does not save to disk.
        /// </summary>
        public bool SaveProp(int objId, int propFieldId, int langId, string value)
        {
            var valueList = Query("obj_prop_value", "obj_id", objId.ToString());
            foreach (var element in valueList)
            {
                // The int casts throw on attribute text that is not an integer; the null checks
                // keep rows without the attribute from reaching them.
                if (element.Attribute("language_id") != null && (int) element.Attribute("language_id") == langId &&
                    element.Attribute("obj_prop_field_id") != null &&
                    (int) element.Attribute("obj_prop_field_id") == propFieldId)
                {
                    if (element.Element("value") != null)
                    {
                        // Setting Value replaces the child's content with plain text, so any
                        // earlier CDATA wrapper is dropped, and unlike SaveValues no 500-character
                        // cut is made.
                        element.Element("value").Value = value;
                        element.SetAttributeValue("x_modified", DateTime.Now);
                        // For field 1 the longvalue child, if present, gets the same full text.
                        if (propFieldId == 1 && element.Element("longvalue") != null)
                        {
                            element.Element("longvalue").Value = value;
                        }

                        return true;
                    }
                }
            }

            {
                // The new row is built from an Obj_Prop_Value carrying only object, language,
                // field and value, and then it is timestamped.
                var prop = GetList("obj_prop_value");
                var newVal = new Obj_Prop_Value
                             {
                                 obj_id = objId,
                                 language_id = langId,
                                 obj_prop_field_id = propFieldId,
                                 value = value
                             };
                var xml = newVal.ToXElement(false);
                xml.SetAttributeValue("x_modified", DateTime.Now);
                prop.Add(xml);
            }

            return true;

        }


        /// <summary>
        /// Integer convenience overload; the value is matched as its decimal text.
        /// </summary>
        public IEnumerable<XElement> Query(string elementName, string attribute, int intValue, bool checkExistAttribute = false)
        {
            return Query(elementName, attribute, intValue.ToString(), checkExistAttribute);
        }

        /// <summary>
        /// Returns null when no tree is loaded or the element name has no list, so callers that
        /// chain LINQ on the result throw in those cases. The result is deferred and is evaluated
        /// again on each enumeration.
        /// </summary>
        public IEnumerable<XElement> Query(string elementName, string attribute, string value, bool checkExistAttribute=false)
        {
            if (_xml == null) return null;

            var list = GetList(elementName);
            if (list == null) return null;


            // In this mode value is ignored and every row that has the attribute is returned; the
            // Query("obj", "id", "", true) calls use it to list all rows.
            if (checkExistAttribute)
            {
                return list.Elements(elementName).Where(el => el.Attribute(attribute) != null);
            }
            // A missing attribute casts to a null string, which never equals a non-null value.
            return list.Elements(elementName).Where(el =>  (string) el.Attribute(attribute) == value);
        }

        /// <summary>
        /// Only these five row names have lists; any other name, or a root without the list
        /// element, yields null.
        /// </summary>
        private XElement GetList(string elementName)
        {
            XElement list = null;
            switch (elementName)
            {
                case "obj":
                    {
                        list = _xml.Element("OBJ_LIST");
                        break;
                    }
                case "obj_prop_value":
                    {
                        list = _xml.Element("PROP_LIST");
                        break;
                    }
                case "obj_relation":
                    {
                        list = _xml.Element("REL_LIST");
                        break;
                    }
                case "obj_language":
                    {
                        list = _xml.Element("LANG_LIST");
                        break;
                    }
                case "page_obj":
                    {
                        list = _xml.Element("META_PAGES");
                        break;
                    }
            }
            return list;
        }

        /// <summary>
        /// Rows whose attribute text differs from value, including rows that lack the attribute;
        /// QueryNot("obj", "obj_class_id", "4") gives every non-container object.
        /// </summary>
        public IEnumerable<XElement> QueryNot(string elementName, string attribute, string value)
        {
            if (_xml == null) return null;
            var list = GetList(elementName);
            if (list == null) return null;

            return list.Elements(elementName).Where(el => (string)el.Attribute(attribute) != value);
        }

        /// <summary>
        /// Load containers relative to the objectt
        /// </summary>
        /// <param name="obj"></param>
        /// <param name="level">if obj == null, load containers at specified level</param>
        /// <param name="liteMode">skip loading nested containers</param>
        /// <returns>List of Obj</returns>
        public List<Obj> LoadContainers(Obj obj, int level, bool liteMode = false)
        {
            // Stays empty when obj is null and level is 0 or less.
            var containers = new List<Obj>();

            if (obj != null)
            {
                // Containers already attached to obj are returned as they are, even if they were
                // loaded with a different liteMode.
                if (obj.Containers != null) return obj.Containers;

                // Ids become strings because they are compared against the id attribute text.
                var childIds = obj.Relations.Select(r => r.child_obj_id.ToString()).ToList();

                // Class id 4 marks container objects here; each one found is then given the
                // position of its relation from obj.
                containers = Query("obj", "obj_class_id", "4")
                    .Where(x => childIds.Contains(x.Attribute("id").Value))
                    .Select(x => x.ParseObj()).ToList();

                foreach (var container in containers)
                {
                    var rel =
                        obj.Relations.FirstOrDefault(r => r.child_obj_id == container.obj_id);
                    if (rel != null) container.Position = rel.position;
                
                }

                // OrderBy is stable, so containers with equal positions keep document order.
                containers = containers.OrderBy(c => c.Position).ToList();


            }
            else if (level > 0)
            {
                // Without a parent object, top-level containers are chosen by their level
                // attribute and container_type 1; the nullable casts skip rows lacking either
                // attribute.
                var query = Query("obj", "obj_class_id", "4");
                if (query != null)
                {
                    containers =
                        query.Where(c => (int?) c.Attribute("level") == level && (int?) c.Attribute("container_type") == 1)
                             .Select(c => c.ParseObj()).ToList();
                }

            }

            foreach (var container in containers)
            {
                // A top-level container has no parent relation, so a default Obj_Relation supplies
                // its mode.
                var idRel = obj != null
                    ? obj.Relations.FirstOrDefault(r => r.child_obj_id == container.obj_id)
                    : new Obj_Relation();
                if (idRel != null)
                    container.RelationMode = idRel.mode;
                // Each piece is filled only when missing. Unless liteMode is set, nested
                // containers are loaded by recursion, and the early return at the top stops any
                // Obj from being expanded twice.
                if (container.Relations == null) container.Relations = LoadRelations(container.obj_id);
                if (container.Fields == null) container.Fields = LoadFields(container, liteMode);
                if (!liteMode && container.Containers == null)
                {
                    container.Containers = LoadContainers(container, 0, liteMode);
                }
            }
            return containers;
        }

        /// <summary>
        /// Parses every property row of the object, in document order.
        /// </summary>
        public List<Obj_Prop_Value> LoadProperties(int objId)
        {
            var query = Query("obj_prop_value", "obj_id", objId.ToString()).Select(x => x.ParseProp());
            return query.ToList();
        }

        /// <summary>
        /// Children of the container that are not class 4 become fields. container.Relations must
        /// already be set, because Select on null throws.
        /// </summary>
        public List<Obj> LoadFields(Obj container, bool liteMode = false)
        {
            var childIds = container.Relations.Select(r => r.child_obj_id.ToString()).ToList();

            var list = QueryNot("obj", "obj_class_id", "4")
                            .Where(x => childIds.Contains(x.Attribute("id").Value))
                            .Select(x => x.ParseObj()).ToList();

            foreach (var field in list)
            {
                // Every field gets its property rows attached, whatever its class.
                field.Properties = Query("obj_prop_value", "obj_id", field.obj_id.ToString()).Select(p => p.ParseProp()).ToList();
                if (field.obj_class_id == (int) CuClass.ContainerSet)
                {
                    if (_loadedContainerSets.Contains(field.obj_id))
                    {
                        // load container set only in first request
                        // set to null on next request
                        continue;
                    }

                    // The id is recorded before the header and data are loaded, so recursion
                    // reached through LoadContainers does not expand this set again.
                    _loadedContainerSets.Add(field.obj_id);

                    // The header step fills field.Containers, which both LoadObjectSetData and the
                    // master-id check below read, so it has to run first.
                    field.ObjectSetDataHeader = LoadObjectSetDataHeader(field);
                    field.ObjectSetData = LoadObjectSetData(field);
                    if (field.Containers.Count > 0)
                    {
                        field.ObjectSetMasterId = field.Containers[0].obj_id; //for find the field template in master object
                    }

                }
            }


            return list;
        }

        /// <summary>
        /// Children of the object, ordered by ascending position.
        /// </summary>
        public List<Obj_Relation> LoadRelations(int containerId)
        {
            var xml = Query("obj_relation", "parent_obj_id", containerId.ToString());
            return xml.Select(r => r.ParseObjRelation()).OrderBy(r => r.position).ToList();
        }

        /// <summary>
        /// Every relation in which the object is a child, in document order.
        /// </summary>
        public List<Obj_Relation> LoadParentRelations(int containerId)
        {
            var xml = Query("obj_relation", "child_obj_id", containerId.ToString());
            return xml.Select(r => r.ParseObjRelation()).ToList();
        }

        /// <summary>
        /// The first container of a container set serves as its column template. It is loaded in
        /// liteMode so nested containers are skipped, and IsContainsImage is set when any template
        /// field is an Image. The result is empty when there is no container or the first one has
        /// no fields.
        /// </summary>
        private List<Obj> LoadObjectSetDataHeader(Obj obj)
        {
            var containers = new List<Obj>(); 
            if (obj.Relations == null) obj.Relations = LoadRelations(obj.obj_id);
            if (obj.Containers == null) obj.Containers = LoadContainers(obj, 0, true);
            if (obj.Containers.Count > 0 && obj.Containers[0].Fields.Count > 0)
            {
                containers = obj.Containers[0].Fields; //load header at first container
                obj.IsContainsImage = obj.Containers[0].Fields.Any(f => f.obj_class_id == (int) CuClass.Image);
            }

            return containers;
        }

        /// <summary>
        /// Maps each container after the first to its fields; containers [10, 11, 12] give {11:
        /// fields, 12: fields}. At least two containers and a non-empty first container are needed,
        /// a repeated id keeps its first entry, and obj.Containers must not be null.
        /// </summary>
        public Dictionary<int, List<Obj>> LoadObjectSetData(Obj obj)
        {
            var containers = new Dictionary<int, List<Obj>>();
            if (obj.Containers.Count > 1 && obj.Containers[0].Fields.Count > 0)
            {
                bool first = true;
                foreach (var container in obj.Containers)
                {
                    if (first)
                    {
                        first = false;
                        continue; //skip first container
                    }

                    if (!containers.ContainsKey(container.obj_id)) containers.Add(container.obj_id, container.Fields);
                }

            }

            return containers;
        } 

        /// <summary>
        /// Copies the master object and one level of its fields under cuListId as a new entry. It
        /// returns true even when the master row is missing.
        /// </summary>
        public bool AddEntry(int pageId, int cuListId, int masterId)
        {
            var masterObj = Query("obj", "id", masterId.ToString()).FirstOrDefault();
            if (masterObj != null)
            {
                var setMaster = masterObj.ParseObj();
                var newId = CopyObject(setMaster, cuListId, true, true);
            }


            return true;
        }

        /// <summary>
        /// Copies obj, its parent relations and its properties into this document under a new id.
        /// This changes the passed Obj and its relation and property objects in place. With
        /// copySub, the fields are copied as well, but with copySub false, so only one level deep.
        /// </summary>
        public int CopyObject(Obj obj, int parentId, bool copySub, bool isAddEntry = false)
        {
            Debug.WriteLine("CopyObj from parent: " + parentId);
            if (obj.Relations == null) obj.Relations = LoadRelations(obj.obj_id);
            if (obj.ParentRelations == null) obj.ParentRelations = LoadParentRelations(obj.obj_id);
            if (obj.Fields == null) obj.Fields = LoadFields(obj);
            if (obj.Properties == null)
            {
                obj.Properties = Query("obj_prop_value", "obj_id", obj.obj_id.ToString()).Select(
                    p => p.ParseProp()).ToList();
            }
            // The new id is assigned only after all loads, because those loads look rows up by the
            // old id.
            obj.obj_id = GetNewObjId();

            //obj
            var objlist = GetList("obj");
            objlist.Add(obj.ToXElement(true));

            //relation
            var relationList = GetList("obj_relation");
            // The parent's relations are counted once, so the copy goes last; a parent with three
            // children gives position 3.
            var relations = LoadRelations(parentId);
            foreach (var rel in obj.ParentRelations)
            {
                rel.parent_obj_id = parentId;
                rel.child_obj_id = obj.obj_id;
                rel.status = 3;
                rel.type = 3;
                rel.mode = 0;
                rel.position = relations.Count; //at last
                if (parentId == rel.parent_obj_id)
                {
                    relationList.Add(rel.ToXElement(true));
                }
            }

            //properties
            var propList = GetList("obj_prop_value");
            foreach (var prop in obj.Properties)
            {
                prop.obj_id = obj.obj_id;
                propList.Add(prop.ToXElement(true));
            }

            if (copySub)
            {
                foreach (var subObj in obj.Fields)
                {
                    Debug.WriteLine("CopyChildObject: " + subObj.obj_id);
                    CopyObject(subObj, obj.obj_id, false, false);
                }
            }
            return obj.obj_id;
        }

        /// <summary>
        /// Like CopyObject, but everything is read from editorService and written into this
        /// document, with new ids taken from this document's sequence. Relation positions are kept
        /// from the source.
        /// </summary>
        public int CopyObjectFrom(Obj sourceObj, int parentId, bool copySub, XmlObjectService editorService)
        {
      
            if (sourceObj.Relations == null) sourceObj.Relations = editorService.LoadRelations(sourceObj.obj_id);
            if (sourceObj.ParentRelations == null) sourceObj.ParentRelations = editorService.LoadParentRelations(sourceObj.obj_id);
            if (sourceObj.Fields == null) sourceObj.Fields = editorService.LoadFields(sourceObj);
            if (sourceObj.Properties == null)
            {
                sourceObj.Properties = editorService.Query("obj_prop_value", "obj_id", sourceObj.obj_id.ToString()).Select(
                    p => p.ParseProp()).ToList();
            }
            // This loads with liteMode off, so nested containers come along and are copied by the
            // recursion below.
            if (sourceObj.Containers == null) sourceObj.Containers = editorService.LoadContainers(sourceObj, 0);

            // The id is assigned after the loads, which still need the source id.
            sourceObj.obj_id = GetNewObjId();

            //obj
            var objlist = GetList("obj");
            objlist.Add(sourceObj.ToXElement(true));

            //relation
            var relationList = GetList("obj_relation");
            foreach (var rel in sourceObj.ParentRelations)
            {
                rel.parent_obj_id = parentId;
                rel.child_obj_id = sourceObj.obj_id;
                rel.status = 3;
                rel.type = 3;
                rel.mode = 0;
                relationList.Add(rel.ToXElement(true));
            }

            //properties
            var propList = GetList("obj_prop_value");
            foreach (var prop in sourceObj.Properties)
            {
                prop.obj_id = sourceObj.obj_id;
                propList.Add(prop.ToXElement(true));
            }

            if (copySub)
            {
                foreach (var subObj in sourceObj.Fields)
                {
                    // Container sets are copied with their whole subtree, while plain fields are
                    // copied without children.
                    if (subObj.obj_class_id == (int)CuClass.ContainerSet)
                    {
                        CopyObjectFrom(subObj, sourceObj.obj_id, true, editorService);
                    }
                    else
                    {
                        CopyObjectFrom(subObj, sourceObj.obj_id, false, editorService);                        
                    }
                }
                // Each container is copied with copySub true, so its own fields and containers are
                // copied as well.
                foreach (var container in sourceObj.Containers)
                {
                    CopyObjectFrom(container, sourceObj.obj_id, true, editorService);
                    
                }
              
                
            }
            return sourceObj.obj_id;
        }

        /// <summary>
        /// A missing sequence element is created with value 0. The id is not written to disk until
        /// Save is called.
        /// </summary>
        public int GetNewObjId()
        {
            var sequence = _xml.Element("sequence");
            if (sequence == null)
            {
                sequence = new XElement("sequence") { Value = "0" };
                _xml.Add(sequence);
            }

            // The sequence value is read from the file only while _objSeq is 0; after that the
            // in-memory counter drives it.
            if (_objSeq == 0)
            {
                _objSeq = int.Parse(sequence.Value);
            }

            // The pre-decrement means the stored value equals the id just returned; a stored "-7"
            // gives -8, then -9.
            sequence.SetValue(--_objSeq);
            return _objSeq;
        }

        /// <summary>
        /// Works like GetNewObjId on the "unique_sequence" element, but saves at once, so it throws
        /// when Readonly is set.
        /// </summary>
        public int GetUniqueObjId()
        {
            var sequence = _xml.Element("unique_sequence");
            if (sequence == null)
            {
                sequence = new XElement("unique_sequence") { Value = "0" };
                _xml.Add(sequence);
            }

            if (_uniqueSeq == 0)
            {
                _uniqueSeq = int.Parse(sequence.Value);
            }

            // This keeps its own counter, separate from the one GetNewObjId uses.
            sequence.SetValue(--_uniqueSeq);
            Save();
            return _uniqueSeq;
        }

        public bool DeletePage(XElement elm)
        {
            // The element is detached from its list and appended to the recycle bin; nothing is
            // saved.
            elm.Remove();
            RecycleBin.Add(elm);

            return true;
        }

        /// <summary>
        /// Deletes the object, every relation naming it as parent or child, and its children
        /// recursively, moving each removed row into the recycle bin. Ids of File objects are
        /// appended with a trailing comma, for example "15,22,". It returns true even when the
        /// object is not found.
        /// </summary>
        public bool DeleteObject(int objId, int parentId, ref string deleteFileIds)
        {
            var objXml = Query("obj", "id", objId.ToString()).FirstOrDefault();

            if (objXml != null)
            {
                var obj = objXml.ParseObj();
                // Child relations are parsed before the relation rows are removed, so the child
                // ids are still known afterwards.
                obj.Relations = LoadRelations(objId);
                // Delete all relations where the object is included
                var relations = Query("obj_relation", "parent_obj_id", objId.ToString()).ToList();
                relations.AddRange(Query("obj_relation", "child_obj_id", objId.ToString()).ToArray());

                foreach (var el in relations)
                {
                    el.Remove();
                    RecycleBin.Add(el);
                }

                // Query for all children of this element (fields and containers)

                var childIds = obj.Relations.Select(r => r.child_obj_id.ToString()).ToList();

                // Filtering out class "-1" keeps every other obj row, and the child-id filter then
                // narrows it to this object's children.
                var children = QueryNot("obj", "obj_class_id", "-1")
                                .Where(x => childIds.Contains(x.Attribute("id").Value))
                                .ToList();

                // Loop through them and delete one by one calling again this function writing it's id as the parent id
                foreach (var el in children)
                {
                    DeleteObject((int)el.Attribute("id"), objId, ref deleteFileIds);

                    el.Remove();
                    RecycleBin.Add(el);
                }

                if (obj.obj_class_id == (int) CuClass.File)
                {
                    // The id is appended before the object row is moved to the recycle bin.
                    deleteFileIds += string.Format("{0},", obj.obj_id);
                }

                // Remove the object
                objXml.Remove();
                RecycleBin.Add(objXml);
            }

            return true;
        }

        /// <summary>
        /// Finds or creates the recycleBin element under the root once, then caches it for later
        /// calls.
        /// </summary>
        public XElement RecycleBin
        {
            get {
                if (_recycleBin != null) return _recycleBin;
                _recycleBin = _xml.Element("recycleBin");
                if (_recycleBin == null)
                {
                    _recycleBin = new XElement("recycleBin");
                    _xml.Add(_recycleBin);
                }
                return _recycleBin;
            }
            
        }
        private XElement _recycleBin;

        /// <summary>
        /// orderList maps a position (as text, parsed with int.Parse) to a child id; {"0": 42, "1":
        /// 17} puts child 42 first. Only relations under this parent change, no timestamp is set,
        /// and nothing happens when the parent obj row is missing.
        /// </summary>
        public void SavePosition(int parentId, Dictionary<string, int> orderList)
        {
            var parent = Query("obj", "id", parentId.ToString()).FirstOrDefault();
            if (parent != null)
            {
                // The deferred query is enumerated again for each entry.
                var relations = Query("obj_relation", "parent_obj_id", parentId.ToString());
                foreach (var kvp in orderList)
                {
                    var rel =
                        relations.Where(r => (int) r.Attribute("child_obj_id") == kvp.Value).FirstOrDefault();
                    if (rel != null)
                    {
                        rel.SetAttributeValue("position", int.Parse(kvp.Key));
                    }
                }               
            }

        }

        /// <summary>
        /// Runs an XPath query relative to the root and returns the matches as a list.
        /// </summary>
        public List<XElement> XPath(string xpath)
        {
            return _xml.XPathSelectElements(xpath).ToList();
        }

        /// <summary>
        /// Appends the element directly under the root, outside the typed lists.
        /// </summary>
        public void Add(XElement elm)
        {
            _xml.Add(elm);
        }

        /// <summary>
        /// Reads library ids from add entries keyed container, part and page anywhere under the
        /// root. A missing entry gives 0, and an entry without a value attribute throws on the
        /// cast.
        /// </summary>
        public EditorSetting GetEditorSetting()
        {
            var cont = _xml.XPathSelectElements("//library/add[@key='container']").FirstOrDefault();
            var part = _xml.XPathSelectElements("//library/add[@key='part']").FirstOrDefault();
            var page = _xml.XPathSelectElements("//library/add[@key='page']").FirstOrDefault();

            int contLibId = cont!=null?(int)cont.Attribute("value"):0;
            int partLibId = part != null ? (int)part.Attribute("value") : 0;
            int pageLibId = page != null ? (int)page.Attribute("value") : 0;
            
            var setting = new EditorSetting
                {
                    ContainerLibId = contLibId,
                    PageLibId = pageLibId,
                    PartLibId = partLibId
                };
            return setting;
        }

        /// <summary>
        /// Parses every language row of the object.
        /// </summary>
        public List<Obj_Language> LoadLanguages(int objId)
        {
            var languages = Query("obj_language", "obj_id", objId.ToString()).Select(
                    l => l.ParseLanguage()).ToList();
            return languages;
        }

        /// <summary>
        /// Position of the first relation that has the object as child, or 1 when it has none.
        /// </summary>
        public int LoadPosition(int objId)
        {
            var objXml = Query("obj_relation", "child_obj_id", objId.ToString()).FirstOrDefault();
            if (objXml == null) return 1;
            return (int)objXml.Attribute("position");
        }

        public void SaveLanguages(int objId, string languages)
        {
            // Wrapping the list in commas makes the search match whole ids only: "2,10" becomes
            // ",2,10,", which contains ",10," but not ",1,".
            languages = string.Format(",{0},", languages);
            var items = Query("obj_language", "obj_id", objId.ToString());
            // Only existing language rows are updated, and listed languages get publish 1 while
            // all others get 0. Rows are timestamped only when their value changes, and nothing is
            // saved.
            foreach (var langXml in items)
            {
                var lang = langXml.ParseLanguage();

                if (languages.IndexOf(","+lang.language_id+",", StringComparison.Ordinal) >= 0)
                {
                    if (lang.publish != 1)
                    {
                        langXml.SetAttributeValue("publish", "1");
                        langXml.SetAttributeValue("x_modified", DateTime.Now);
                    }
                }
                else //not found
                {
                    if (lang.publish == 1)
                    {
                        langXml.SetAttributeValue("publish", "0");
                        langXml.SetAttributeValue("x_modified", DateTime.Now);
                    }
                }
            }
        }

        /// <summary>
        /// Gives every obj row a fresh negative id, records the old one in old_id and marks the row
        /// x_new. It then rewrites properties, relations and languages that point at the old id,
        /// and links parentId to the first new id. The return value collects error messages and is
        /// empty when nothing fails.
        /// </summary>
        public string GenerateNewIds(int parentId, int uniqueId)
        {
 
            var idMap = new Dictionary<int, int>();
       
            var list = Query("obj", "id", "", true).Select(q => q.ParseObj()).ToList();
            var strDebug = "";
            int firstId = -1;
            // The filter runs lazily and sees keys already added, so a second row with the same id
            // is skipped instead of making Add throw.
            foreach (var o in list.Where(o=>!idMap.ContainsKey(o.obj_id)))
            {
                var newObjId = GetNewObjId();
                // firstId is the id given to the first obj row in document order.
                if (idMap.Count == 0) firstId = newObjId;
                idMap.Add(o.obj_id, newObjId);
            }
            var elements = Query("obj", "id", "", true).ToList();
            var rel = GetList("obj_relation");
            // This relation links the given parent to the first id the renumbering hands out.
            var r = new Obj_Relation { mode = 3, type = 3, parent_obj_id = parentId, child_obj_id = firstId };
            // This relation is added before the renumbering loop, already pointing at the new id.
            rel.Add(r.ToXElement(false));

            foreach (var xel in elements)
            {
                var id = int.Parse(xel.Attribute("id").Value);
                if (idMap.ContainsKey(id))
                {
                    var newId = idMap[id];
                    xel.SetAttributeValue("id", newId);
                    xel.SetAttributeValue("old_id", id);
                    xel.SetAttributeValue("x_new", "1");
                    // The object renumbered to the first new id gets the unique id and parent
                    // page id attached.
                    if (newId == firstId)
                    {
                        xel.SetAttributeValue("unique_id", uniqueId);
                        xel.SetAttributeValue("parent_page_id", parentId);
                    }


                    // Each renumbered object is written to disk at once. A failure, such as Save
                    // refusing in Readonly mode, is caught and recorded, and the loop goes on.
                    try
                    {                       
                        //properties
                        var proProps = Query("obj_prop_value", "obj_id", id.ToString());
                        foreach (var prop in proProps)
                        {
                            prop.SetAttributeValue("obj_id", newId);
                        }
                        //child relation
                        var childRelations = Query("obj_relation", "child_obj_id", id.ToString());
                        foreach (var obj_relation in childRelations)
                        {
                            obj_relation.SetAttributeValue("child_obj_id", newId);
                        }
                        //parent relation
                        var parentRelations = Query("obj_relation", "parent_obj_id", id.ToString());
                        foreach (var obj_relation in parentRelations)
                        {
                            obj_relation.SetAttributeValue("parent_obj_id", newId);
                        }
                        //languages
                        var languages = Query("obj_language", "obj_id", id.ToString());
                        foreach (var obj_language in languages)
                        {
                            obj_language.SetAttributeValue("obj_id", newId);
                        }
                            
                        Save();
                    }
                    catch (Exception ex)
                    {
                        // Messages are separated by a dashed line.
                        strDebug += ex.Message + "\r\n-------------------------\r\n";
                    }

                    

                }
            }
            foreach (var id in idMap)
            {
                Debug.WriteLine("{0} - {1}", id.Key, id.Value);                
            }
            return strDebug;


        }

        public void SetPageTitle(string title)
        {
            // The page is the obj row with id -1; its caption attribute and its language-0 Caption
            // property both receive the title before saving.
            var page = Query("obj", "id", "-1").FirstOrDefault();
            if (page != null)
            {
                page.SetAttributeValue("caption", title);
                SaveProp(-1, PropField.Caption, 0, title);
                Save();
            }
        }

        /// <summary>
        /// Uses the META_PAGES rows. For a page it returns true only when exactly two of those rows
        /// have the Page class. For a part it returns true when no row has a parent among the
        /// part's direct children. Any exception gives false.
        /// </summary>
        public bool GetDeletePermission(int objId, bool isPart=false)
        {
            try
            {
                var pages = Query("page_obj", "id", "", true).Select(p => p.ParsePageObj()).ToList();
                if (!isPart)
                {
                    //page
                    if (pages.Count(p => p.obj_class_id == (int) CuClass.Page) == 2)
                    {
                        //only one work page
                        return true;
                    }
                }
                else
                {
                    //part
                    var contentList =
                        pages.Where(p => p.parent_id == objId).Select(p => p.obj_id).ToList();
                    var count = pages.Count(p => contentList.Contains(p.parent_id));
                    return count <= 0;
                }
            }
            catch (Exception)
            {
                
                
            }

            return false;
        }


    }
}
