/*
 * Applies a batch of object changes described in an XML document to the content database. Start
 * runs four steps in order: it deletes the objects in the XML recycle bin, creates the objects
 * flagged x_new (creating parents first, recursively), applies x_modified statuses and property
 * values, and inserts frontend mappings for new pages and files. Negative XML ids stand for
 * objects not yet in the database, and _objIdMapping, shared across recursive AddObj calls,
 * translates them to created ids. Page ids to publish collect in PageListPublish for a later
 * Publish call, and many failures are recorded in ErrorList instead of being thrown. One
 * SqlConnection is reused: it is opened on demand and closed after each SQL call.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using Renmenex.ContentProperty.Render;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentUpdate;
using Renmenex.ObjectXml;
using NLog;

namespace Renmenex.ContentProperty.Web.Lib
{
    public class ImportObjectXml
    {
        public IContentPropertyService ContentPropertyService { get; set; }

        private readonly string _xmlFile;
        private XmlObjectService _xmlService;
        private List<string> _ErrorList;
        private List<string> _LogList;
        /// <summary>
        /// Page id given to the constructor; the value -1 switches SaveMapping to build frontend
        /// keys from _ParentObjId and _UniquePageId.
        /// </summary>
        private int _PageId = 0;
        /// <summary>
        /// Set from the parent_page_id attribute of new page -1 when its old_id is non-empty;
        /// SaveMapping uses it as the key prefix for that page.
        /// </summary>
        private int _ParentObjId = 0;
        /// <summary>
        /// Parsed from the unique_id attribute of new page -1; it stays 0 when the attribute is
        /// empty or not numeric.
        /// </summary>
        private int _UniquePageId = 0;
        private bool _IsDeletePage = false;
        private int _ParentPageId = 0;
        /// <summary>
        /// Set by Delete when a removed object has a parent page at index 1, or by
        /// CopyAdditionalPageData when a new page sits under a page; it makes Publish also publish
        /// the main navigation.
        /// </summary>
        private bool _ParentObjIsPage = false;
        /// <summary>
        /// Maps XML ids (negative for new objects) to created database ids. AddObj checks it before
        /// creating, so each XML object is created at most once per instance even when it is
        /// reached both as a parent and from the x_new list.
        /// </summary>
        private Dictionary<int, int> _objIdMapping;
        /// <summary>
        /// Subset of _objIdMapping holding only page and file objects; these are the rows
        /// SaveMapping writes.
        /// </summary>
        private Dictionary<int, int> _objIdMappingPageFile;
        private IDbConnection _conn;

        private Logger _logger = LogManager.GetCurrentClassLogger();

        private int _contactId;
        private bool _isPreview;
        /// <summary>
        /// Ids already handled by TriggerPDFConvert, so each file is checked at most once per
        /// instance; the list is created on first use.
        /// </summary>
        private List<int> PDFObjects;
        public List<string> ErrorList
        {
            get { return _ErrorList; }
        }
        public List<string> LogList
        {
            get { return _LogList; }
        }
        public List<int> PageListPublish { get; set; }
        public int ParentPageObjId
        {
            get { return _ParentPageId; }
        }

        /// <summary>
        /// Only stores state: the XML is wrapped in a read-only XmlObjectService, the connection is
        /// built from the "DSN" app setting but not opened, and a positive pageId is added to the
        /// publish list first.
        /// </summary>
        public ImportObjectXml(string xml, int pageId)
        {
            _xmlFile = xml;
            _PageId = pageId;

            _conn = new SqlConnection(System.Configuration.ConfigurationManager.AppSettings["DSN"]);
            _ErrorList = new List<string>();
            _LogList = new List<string>();

            PageListPublish = new List<int>();
            if (pageId > 0)
            {
                PageListPublish.Add(pageId);
            }

            _objIdMapping = new Dictionary<int, int>();
            _objIdMappingPageFile = new Dictionary<int, int>();
            _xmlService = new XmlObjectService(_xmlFile) {Readonly = true};
        }
        public bool IsPreview
        {
            get
            {
                return _isPreview;
            }
            set
            {
                _isPreview = value;
            }
        }

        public async System.Threading.Tasks.Task Start(string contactId)
        {
            // If contactId is not numeric, TryParse leaves _contactId at 0; that value is later
            // passed to SetDefaultContentProperty.
            int.TryParse(contactId, out _contactId);

            Delete();
            AddNew();
            Update();
            // SaveMapping must run last, because it reads the page and file mapping that AddNew
            // fills.
            SaveMapping();
        }

        private void SaveMapping()
        {
            try
            {
                _LogList.Add("SaveMapping");
                const string sqlTemplate = @"insert into UNDA_Data_Obj_Frontend_Mapping(fk_CORE_Base_Client_id, fk_UNDA_Data_Obj_id_frontend, fk_UNDA_Data_Obj_id, Hide)
                                VALUES (0, '{0}{1}', {2}, 0);";
                var sb = new StringBuilder();
                foreach (var item in _objIdMappingPageFile)
                {
                    // With _PageId -1, the entry for XML id -1 gets _ParentObjId plus
                    // _UniquePageId (12 and 7 give '127'), while other entries get _UniquePageId
                    // plus their XML id (7 and -2 give '7-2'); an entry for -1 falls to the second
                    // form when _ParentObjId is 0.
                    if (_PageId == -1)
                    {
                        if (item.Key == -1 && _ParentObjId != 0)
                        {
                            sb.AppendFormat(sqlTemplate, _ParentObjId, _UniquePageId, item.Value);
                        }
                        else
                        {
                            sb.AppendFormat(sqlTemplate, _UniquePageId, item.Key, item.Value);
                        }
                    }
                    else
                    {
                        sb.AppendFormat(sqlTemplate, _PageId, item.Key, item.Value);
                    }
                }
                if (sb.Length == 0)
                {
                    // No page or file was created, so nothing is sent; the finally block still
                    // closes the connection.
                    return;
                }
                if (_conn.State != ConnectionState.Open)
                {
                    _conn.Open();
                }

                var cmd = new SqlCommand(sb.ToString(), (SqlConnection) _conn)
                {
                    CommandType = CommandType.Text
                };
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                _ErrorList.Add("SaveMapping error: " + ex.Message);
            }
            finally
            {
                _conn.Close();
            }
        }

        public void End()
        {
            _ErrorList.Clear();
            _LogList.Clear();
            _LogList.Add("End()");
        }

        private void Delete()
        {
            _LogList.Add("Delete()");
            const string sqlTemplateDocPubList = @"update UNDA_Data_Publish_ListDocument set Hide=1 where fk_UNDA_Data_Obj_Id_Document={0};
 ";
            var sqlDocPubList = new StringBuilder();

            int cnt = 0;
            var elements = _xmlService.RecycleBin.Elements("obj").ToList();
            foreach (var xElement in elements)
            {
                Renmenex.ObjectXml.Obj obj = xElement.ParseObj();
                if (obj.obj_id > 0)
                {
                    var dbObj = new Renmenex.ContentUpdate.Obj(obj.obj_id);
                    DeleteResourceDto deleteResourceDto = null;

                    // Resource files are read before dbObj.Delete(), while the object still
                    // exists, and removed only after the delete.
                    deleteResourceDto = UtilCommon.GetDeleteResourceFiles(dbObj);

                    if (dbObj.ClassId == (int)CuClass.Page)
                    {
                        _IsDeletePage = true;
                    }
                    try
                    {
                        // Any exception from this parent lookup is ignored, so the object is still
                        // deleted.
                        if (dbObj.ParentPages[1] != null && ((Renmenex.ContentUpdate.Obj) dbObj.ParentPages[1]).Id > 0)
                        {
                            _ParentObjIsPage = true;
                        }
                    }
                    catch (Exception)
                    {
                        
                    }
                    

                    dbObj.Delete();

                    if (dbObj.ClassId == (int)CuClass.File)
                    {
                        sqlDocPubList.AppendFormat(sqlTemplateDocPubList, dbObj.Id);
                    }

                    if (deleteResourceDto != null)
                    {
                        UtilCommon.DeleteResourceFiles(deleteResourceDto, true);
                    }
                }
            }

            // When no file was deleted the string is empty and ExecuteSql returns without opening
            // the connection.
            ExecuteSql(sqlDocPubList.ToString());
        }

        private void AddNew()
        {
            _LogList.Add("AddNew()");
            IEnumerable<XElement> elements = _xmlService.Query("obj", "x_new", "1", false);
            foreach (XElement xElement in elements)
            {
                int createdId = AddObj(xElement);
            }
        }

        private void Update()
        {
            _LogList.Add("Update");
            var propertyObjsIdList = new List<int>();

            // Update objs
            try
            {
                IEnumerable<XElement> elements = _xmlService.Query("obj", "x_modified", "", true);
                foreach (XElement xElement in elements)
                {
                    var statusObj = (int)xElement.Attribute("status_obj");

                    var localObj = new Renmenex.ContentUpdate.Obj((int) xElement.Attribute("id"));
                    // The status is written only when it differs from the stored value.
                    if (localObj.Status_Obj != statusObj)
                        localObj.Status_Obj = statusObj;
                }
            }
            catch (Exception e)
            {
                _ErrorList.Add("update obj error");
                _ErrorList.Add(e.Message);
            }

            // Update obj_relations
            try
            {
                IEnumerable<XElement> elements = _xmlService.Query("obj_relation", "x_modified", "", true);
                foreach (XElement xElement in elements)
                {
                    var relation = new Renmenex.ContentUpdate.Relation();
                    relation.RelationId = (int)xElement.Attribute("id");
                    relation.Position = (int) xElement.Attribute("position");
                }
            }
            catch (Exception e)
            {
                _ErrorList.Add("update obj relation error");
                _ErrorList.Add(e.Message);
            }

            // Update property values
            var properties = _xmlService.Query("obj_prop_value", "x_modified", "", true).ToList();
            foreach (var xProp in properties)
            {
                var prop = xProp.ParseProp();
                if (prop.obj_id > 0)
                {
                    var obj = new Renmenex.ContentUpdate.Obj(prop.obj_id);
                    SetPropertyValue(obj, prop);


                    if (!propertyObjsIdList.Contains(prop.obj_id))
                    {
                        propertyObjsIdList.Add(prop.obj_id);
                    }

                    if (obj.ClassId == (int)CuClass.File)
                    {
                        TriggerPDFConvert(obj.Id);
                    }
                }
            }

            ChangeStatusToModified(string.Join(",", propertyObjsIdList));
        }


        private int AddObj(XElement elm)
        {
            if (elm == null)
                return 0;

            Renmenex.ObjectXml.Obj obj = elm.ParseObj();
            var parentRelations = _xmlService.Query("obj_relation", "child_obj_id", obj.obj_id.ToString(), false).Select(r => r.ParseObjRelation());
            Obj_Relation parentRelObj = parentRelations.FirstOrDefault();

            // New pages -1 and -2 use special parent choices: page -1 takes its type 3 relation,
            // and page -2 takes the relation whose parent is page -1; every other object takes its
            // first parent relation.
            if (obj.obj_id == -1 && obj.obj_class_id == (int)CuClass.Page)
            {
                parentRelObj = parentRelations.FirstOrDefault(r => r.type == 3);
            }
            else if (obj.obj_id == -2 && obj.obj_class_id == (int)CuClass.Page)
            {
                parentRelObj = parentRelations.FirstOrDefault(r => r.parent_obj_id == -1);
            }


            if (parentRelObj != null)
            {
                int parentId = parentRelObj.parent_obj_id;
                if (parentId < 0)
                {
                    if (_objIdMapping.ContainsKey(parentId))
                    {
                        parentId = _objIdMapping[parentId];
                    }
                    else
                    {
                        XElement elmParent = _xmlService.Query("obj", "id", parentId.ToString(), false).FirstOrDefault();
                        parentId = AddObj(elmParent);
                    }
                }

                // The lookup happens after the parent is resolved, so an object already created
                // while creating another object's parent returns its existing id.
                if (_objIdMapping.ContainsKey(obj.obj_id))
                {
                    Debug.WriteLine("Key exists: {0} => {1}", new object[] {obj.obj_id, _objIdMapping[obj.obj_id]});
                    return _objIdMapping[obj.obj_id];
                }

                int createdObjId = ObjAdmin.CreateCUObject(obj.obj_class_id, obj.objname, parentId);
                // The extra page setup runs only for new page -1 when its parent already exists in
                // the database.
                if (obj.obj_id == -1 && obj.obj_class_id == (int)CuClass.Page && parentRelObj.parent_obj_id > 0)
                {
                    if (!string.IsNullOrEmpty(elm.Attribute("old_id").Value))
                    {
                        int parentPageId = 0;
                        if (int.TryParse(elm.Attribute("parent_page_id").Value, out parentPageId))
                        {
                            _ParentObjId = parentPageId;
                        }
                    }
                    if (!string.IsNullOrEmpty(elm.Attribute("unique_id").Value))
                    {
                        int uniqueId = 0;
                        if (int.TryParse(elm.Attribute("unique_id").Value, out uniqueId))
                        {
                            _UniquePageId = uniqueId;
                        }
                    }
                    CopyAdditionalPageData(createdObjId, elm.Attribute("old_id").Value, parentRelObj);
                }

                // Entries (class 4) get their other parent links as well; a new parent that is not
                // yet in the mapping is created first.
                if (obj.obj_class_id == (int)CuClass.Container)
                {
                    var entryObj = new Renmenex.ContentUpdate.Obj(createdObjId);
                    CorrectEntryRelation(createdObjId, parentId);
                    // Other parents are compared by their XML ids, so only relations to a
                    // different parent than the primary one become extra link relations. A failure
                    // on one link is written only to Debug output, and the loop goes on.
                    foreach (Obj_Relation otherRelation in parentRelations.Where(r => r.parent_obj_id != parentRelObj.parent_obj_id))
                    {
                        try
                        {
                            int otherParentId = otherRelation.parent_obj_id;
                            if (otherParentId < 0)
                            {
                                otherParentId = _objIdMapping.ContainsKey(otherParentId)
                                    ? _objIdMapping[otherParentId]
                                    : AddObj(_xmlService.Query("obj", "id", otherParentId.ToString(), false).FirstOrDefault());
                            }
                            ObjAdmin.InsertRelation(otherParentId, createdObjId, RelationMode.Link, RelationType.Normal);
                        }
                        catch (Exception e)
                        {
                            Debug.WriteLine("Add relation error, " + e.Message);
                        }
                    }
                }
                else if (obj.obj_class_id == (int)CuClass.Image || obj.obj_class_id == (int)CuClass.File)
                {
                    // Relations linking new images and files to their parent get status 1.
                    ChangeFileImageRelationStatus(createdObjId, parentId);
                }

                Debug.WriteLine("Created new key: {0} => {1}", new object[] {obj.obj_id, createdObjId});
                // Only the first id created for an XML id is recorded; page and file entries also
                // go to the mapping that SaveMapping writes.
                if (!_objIdMapping.ContainsKey(obj.obj_id))
                {
                    _objIdMapping.Add(obj.obj_id, createdObjId);

                    if (obj.obj_class_id == (int)CuClass.Page || obj.obj_class_id == (int)CuClass.File)
                    {
                        _objIdMappingPageFile.Add(obj.obj_id, createdObjId);
                    }
                }
                // Properties are found by the original XML id, because that is the obj_id the
                // property rows carry.
                SetProperties(createdObjId, obj.obj_id);
                if (!PageListPublish.Contains(createdObjId) && obj.obj_class_id == (int)CuClass.Page)
                {
                    PageListPublish.Add(createdObjId);
                }
                return createdObjId;
            }

            return 0;
        }

        private void TriggerPDFConvert(int objId)
        {
            if (PDFObjects == null)
                PDFObjects = new List<int>();
            if (PDFObjects.Contains(objId))
                return;
            PDFObjects.Add(objId);

            _LogList.Add("TriggerPDFConvert ObjId: " + objId.ToString());
            var dbObj = new Renmenex.ContentUpdate.Obj(objId);
            
            if (dbObj.Properties["filename"].Value.IndexOf(".pdf", StringComparison.CurrentCultureIgnoreCase) > 0 && dbObj.Properties["UsePDFBrowser"].Value == "true")
            {
                var file = new ContentUpdate.File();
                file.Load(objId);
                UtilFile.SendPDFConvertRequest(file);
                _LogList.Add("convert file: " + dbObj.Properties["filename"].Value);
            }
            else
            {
                _LogList.Add("NOT convert file: " + dbObj.Properties["filename"].Value);
            }
        }

        private void SetProperties(int objId, int minusId)
        {
            try
            {
                var newObj = new Renmenex.ContentUpdate.Obj(objId);
                var properties = _xmlService.Query("obj_prop_value", "obj_id", minusId.ToString(), false).ToList();
                foreach (XElement xElement in properties)
                {
                    var prop = xElement.ParseProp();
                    SetPropertyValue(newObj, prop);
                }

                if (newObj.ClassId == (int)CuClass.File)
                {
                    TriggerPDFConvert(objId);
                    var newFile = new FileInfo(newObj.Properties["FileName"].Value);
                    newObj.Properties["FileType"].Value = newFile.Extension.Replace(".", "");
                }
            }
            catch (Exception e)
            {
                _ErrorList.Add("SetProperties: " + e.Message);
            }
        }

        private void SetPropertyValue(Renmenex.ContentUpdate.Obj obj, Obj_Prop_Value prop)
        {
            try
            {
                // The language is set before each write, so every row's value lands in that row's
                // language.
                obj.LanguageCode = prop.language_id;
                string propName = PropHelper.GetPropName(prop.obj_prop_field_id);
                if (prop.obj_prop_field_id == 1) //obj_prop_field_id = 1 is property value
                {
                    // Field 1 is written to "Value", preferring longvalue when it is non-empty.
                    // Other fields go to the name PropHelper returns, and rows with no name are
                    // skipped.
                    obj.Properties["Value"].Value = !string.IsNullOrEmpty(prop.longvalue)
                        ? prop.longvalue
                        : prop.value;
                }
                else if (!string.IsNullOrEmpty(propName))
                {
                    obj.Properties[propName].Value = prop.value;
                }
            }
            catch (Exception e)
            {
                _ErrorList.Add("SetProp error: " + prop.obj_id + " - " + e.Message);
            }
        }

        private void ChangeStatusToModified(string objIds)
        {
            try
            {
                if (_conn.State != ConnectionState.Open)
                {
                    _conn.Open();
                }
                var cmd = new SqlCommand("udsp_UNDA_OBJ_UpdateStatusToModified", (SqlConnection) _conn)
                {
                    CommandType = CommandType.StoredProcedure,
                    Parameters =
                    {
                        new SqlParameter("@ObjIds", objIds)
                    }
                };
                using (var reader = cmd.ExecuteReader())
                {
                    while (reader.Read())
                    {
                        int objId = reader.GetInt32(reader.GetOrdinal("obj_id"));
                        if (!this.PageListPublish.Contains(objId))
                            this.PageListPublish.Add(objId);
                    }
                }
            }
            catch (Exception e)
            {
                _ErrorList.Add("ChangeStatusToModified error: " + e.Message);
            }
            finally
            {
                _conn.Close();
            }
        }

        public void Publish(List<int> pageList)
        {
            foreach (var pageId in pageList)
            {
                try
                {
                    var dbPage = new Renmenex.ContentUpdate.Page(pageId);
                    if (dbPage.ClassId == (int)CuClass.Page)
                    {
                        foreach (Renmenex.ContentUpdate.Relation relation in dbPage.ChildRelations)
                        {
                            if (relation.ChildObj.ClassId == (int)CuClass.Page && relation.ChildObj.ObjName.Equals("generateOnlyContent", StringComparison.CurrentCultureIgnoreCase))
                            {
                                relation.Status = RelationStatus.Good;
                                break;
                            }
                        }

                        if (dbPage.Properties["filename"].Value.ToLower().EndsWith(".cshtml"))
                        {
                            continue;
                        }

                        dbPage.Events["publish"].ContactId = 0;
                        dbPage.Events["publish"].RoleId = 10;
                        dbPage.Events["publish"].Workflow.Start();
                    }
                }
                catch (Exception e)
                {
                    _ErrorList.Add(string.Format("Publish error ({0}): {1}", pageId, e.Message));
                }
            }

            if (this._UniquePageId >= 0 && _ParentObjIsPage || _ParentObjIsPage)
            {                
                PublishMainNav();
            }
        }

        private void PublishMainNav()
        {
            var dbObj = new Renmenex.ContentUpdate.Obj();
            dbObj.LoadByName("intraMainNavigation");
            dbObj.Events["publish"].ContactId = 0;
            dbObj.Events["publish"].RoleId = 10;
            dbObj.Events["publish"].Workflow.Start();
        }

        public int GetNewPageId()
        {
            return _objIdMapping.ContainsKey(-1) ? _objIdMapping[-1] : 0;
        }



        private void CopyAdditionalPageData(int newObjId, string templateId, Obj_Relation parentRelObj)
        {
            var parentObj = new Renmenex.ContentUpdate.Obj(parentRelObj.parent_obj_id);
            if (parentObj.ClassId == (int)CuClass.Page)
            {
                _ParentObjIsPage = true;
                int tplId;
                if (int.TryParse(templateId, out tplId))
                {
                    var tplObj = new Renmenex.ContentUpdate.Obj(tplId);

                    ObjAdmin.SetDefaultContentProperty(tplId, 0, 0, newObjId, 0, _contactId, tplObj.ContentPropertyId);
                    CopyWorkflow(tplId, newObjId);

                    var newObj = new Renmenex.ContentUpdate.Obj(newObjId);
                    newObj.Properties["Deletable"].Value = tplObj.Properties["Deletable"].Value;
                    newObj.Properties["PageLibraryID"].Value = tplObj.Properties["PageLibraryID"].Value;
                    newObj.Properties["LayoutIcon"].Value = tplObj.Properties["LayoutIcon"].Value;
                    newObj.Properties["PartManageable"].Value = tplObj.Properties["PartManageable"].Value;
                    newObj.Properties["ContentPropertyFromParent"].Value = tplObj.Properties["ContentPropertyFromParent"].Value;
                }
            }
            if (parentObj.ClassId == (int)CuClass.PageContentList)
            {
                int tplId;
                if (int.TryParse(templateId, out tplId))
                {
                    ObjAdmin.SetDefaultContentProperty(parentObj.Id, 0, parentObj.Id, newObjId, 0, _contactId,
                        parentObj.ContentPropertyIdSelectionDef);
                    CopyWorkflow(tplId, newObjId);
                }
            }
        }

        private void CopyWorkflow(int tplId, int newObjId)
        {
            string sqlTemplate = @"DELETE FROM obj_workflow WHERE obj_id = @ID;
INSERT INTO obj_workflow (obj_id,workflow_id, [language_id],role_id,event_id,active )
SELECT @ID as Obj_id,workflow_id, [language_id],role_id,event_id,active
FROM obj_workflow Where obj_id =    @source_obj_id;";

            // "@ID" is replaced first; string.Replace is case-sensitive, so it leaves
            // "@source_obj_id" intact for the second replacement.
            sqlTemplate = sqlTemplate.Replace("@ID", newObjId.ToString()).Replace("@source_obj_id", tplId.ToString());

            ExecuteSql(sqlTemplate);
        }

        private void CorrectEntryRelation(int newObjId, int parentId)
        {
            string sqlTemplate = @"DECLARE @childCount AS INT = (select count(*) from OBJ_RELATIONS WHERE parent_obj_id = @parentId );

IF @childCount > 1
BEGIN
    UPDATE OBJ_RELATIONS
    SET 	[status] = 3, [type] = 1, position = @childCount
    WHERE parent_obj_id = @parentId AND child_obj_id = @childId
END";
            sqlTemplate = sqlTemplate.Replace("@parentId", parentId.ToString())
                .Replace("@childId", newObjId.ToString());

            ExecuteSql(sqlTemplate);
        }

        private void ChangeFileImageRelationStatus(int newObjId, int parentId)
        {
            string sqlTemplate = @"UPDATE OBJ_RELATIONS SET 	[status] = 1
WHERE parent_obj_id = @parentId AND child_obj_id = @childId ";
            sqlTemplate = sqlTemplate.Replace("@parentId", parentId.ToString())
                .Replace("@childId", newObjId.ToString());

            ExecuteSql(sqlTemplate);
        }

        private void ExecuteSql(string statements)
        {
            if (string.IsNullOrEmpty(statements.Trim()))
                return;
            try
            {
                if (_conn.State != ConnectionState.Open)
                {
                    _conn.Open();
                }
                var cmd = new SqlCommand(statements, (SqlConnection) _conn)
                {
                    CommandType = CommandType.Text
                };
                cmd.ExecuteNonQuery();
            }
            catch (Exception ex)
            {
                _logger.Debug("Error ExecuteSQL: {0}", statements);
                _ErrorList.Add("ExecuteSQL: " + ex.Message);
            }
            finally
            {
                _conn.Close();
            }
        }
    }
}
