/*
 * An MVC controller that exports content to XML files and imports edited content back into the
 * database. Generate and GenerateEditor write XML from stored objects. Import and EditorImport
 * share ImportContentProperty, which loads content-property imports and first inserts any new base
 * lookup entries through ProcessBaseContent. It then writes the new ids into the pending save
 * commands and saves each command. EditorImport also stores uploaded object XML and zip archives,
 * runs ImportObjectXml, renames the page through SetPageName and publishes the combined list of
 * affected pages. Base content must be inserted before properties are saved, so that saved fields
 * carry real ids instead of placeholders.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Threading.Tasks;
using System.Web;
using System.Web.Mvc;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Xml;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentProperty.Web.Lib;
using Renmenex.ContentUpdate;
using Renmenex.ObjectXml;
using Renmenex.Utility.Extension;
using Obj = Renmenex.ContentUpdate.Obj;
using NLog;

namespace Renmenex.ContentProperty.Web.Controllers
{
    /// <summary>
    /// Besides the four injected services, the controller uses static helpers such as
    /// ContentController.MakePublishListDocument, ContentPropertiesUtility, UtilCommon and the
    /// ContentUpdate Obj wrapper.
    /// </summary>
    public class XmlController : Controller
    {
        /// <summary>
        /// _xmlService reads and writes the property XML files and extracts zip archives.
        /// _objectXmlService builds the object XML returned by GenerateEditor.
        /// </summary>
        private readonly IXmlService _xmlService;
        private readonly IObjectXmlService _objectXmlService;
        private readonly IContentPropertyService _contentPropertyService;
        private readonly IDataService _dataService;

        public XmlController(IXmlService xmlService, IContentPropertyService contentPropertyService,
            IObjectXmlService objectXmlService, IDataService dataService)
        {
            _xmlService = xmlService;
            _objectXmlService = objectXmlService;
            _contentPropertyService = contentPropertyService;
            _dataService = dataService;
        }

        /// <summary>
        /// Writes the property XML for objId, passing false as the second argument. The response
        /// reports success whenever the call returns without throwing. AllowGet lets a plain GET
        /// receive the JSON, which MVC refuses by default.
        /// </summary>
        public JsonResult Generate(int objId)
        {
            _xmlService.CreatePropertyXmlFile(objId, false);

            return Json(new {Success = true}, JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// Runs the content-property import and discards the list of affected page ids that it
        /// returns.
        /// </summary>
        public JsonResult Import()
        {
            ImportContentProperty();
            return Json(new {Success = true}, JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// Returns the distinct positive page object ids touched by the imported save commands. For
        /// example, commands with ObjId 12, 12, null and 0 yield [12].
        /// </summary>
        private List<int> ImportContentProperty()
        {
            var pageIdList = new List<int>();
            var contentPropertyList = _xmlService.LoadXmlToContentProperty();
            foreach (var contentProperty in contentPropertyList)
            {
                // Must run before the inner loop, because it rewrites placeholder base-content ids
                // inside the commands' fields that SaveProperties then persists.
                ProcessBaseContent(contentProperty);
                foreach (var property in contentProperty.SavePropertiesCommandList)
                {
                    _contentPropertyService.SaveProperties(property);

                    if (property.ObjId.HasValue)
                    {
                        // Inside this branch ObjId has a value, so pageObjId is simply the
                        // command's object id.
                        var pageObjId = property.ObjId.HasValue ? property.ObjId.GetValueOrDefault() : -1;
                        // Only positive ids are collected, and duplicates are skipped. User access
                        // and front-end mapping cleanup still run for every command with an ObjId,
                        // including repeats and an id of 0.
                        if (pageObjId > 0 && !pageIdList.Contains(pageObjId))
                            pageIdList.Add(pageObjId);
                        _contentPropertyService.SaveObjUserAccess(pageObjId, property.ClientId, property.ContactId);
                        _dataService.CleanUpFrontendMapping(property.ClientId, pageObjId);
                    }
                    // A publish document is built and saved for every command, whether or not it
                    // has an object id.
                    var newPublishList = ContentController.MakePublishListDocument(property);
                    _contentPropertyService.SavePublishDocument(newPublishList);
                    // Only page-class commands with an object id update the stored content title.
                    // The title comes from the first field keyed CoFi_ContentName; if there is no
                    // such field, the title is left unchanged.
                    if (property.ClassId == (int)CUClass.Page && property.ObjId.HasValue)
                    {
                        var titleField = property.Fields.FirstOrDefault(f => f.FieldKey == FieldKey.CoFi_ContentName);
                        if (titleField != null)
                        {
                            ContentPropertiesUtility.SaveCuContentTitle(property.ClientId,
                                property.ObjId.Value, property.LanguageId, titleField.StringValue);
                        }
                    }
                }
            }
            return pageIdList;
        }

        /// <summary>
        /// Handles seven base lookup lists in the same way: origin, type, theme, tag, project,
        /// dossier and meeting place. Any list may be null and is then skipped. Entries whose id is
        /// zero or negative count as not yet stored, and entries with existing ids are left alone.
        /// One insert runs per language of each new entry, and the returned id replaces the
        /// placeholder in matching fields. For example, with placeholder -3 and two languages, the
        /// first insert might return 101 and turn every -3 into 101. The second insert might return
        /// 102, but by then no field still holds -3, so nothing changes.
        /// </summary>
        private void ProcessBaseContent(ContentPropertyImport contentProperty)
        {
            if (contentProperty.BaseOriginList != null)
            {
                foreach (var baseContentOrigin in contentProperty.BaseOriginList.Contents.Where(c=>c.Content.UNDA_Base_ContentOrigin_id<=0))
                {
                    foreach (var contentLanguage in baseContentOrigin.ContentLanguages)
                    {
                        var oldId = baseContentOrigin.Content.UNDA_Base_ContentOrigin_id;
                        // Contact login group, page object and structure id are passed as 0. The
                        // creating user, Active and isPublic fall back to 0 or false when null.
                        // The origin name is taken from the language's GroupName.
                        var insertBaseContentCommand = BuildInsertBaseContentCommand(
                            baseContentOrigin.Content.fk_CORE_Base_Client_id,
                            baseContentOrigin.Content.UserID_Created.GetValueOrDefault(), 0, FieldKey.CoFi_ContentOrigin,
                            contentLanguage.fk_CORE_Code_Language_id, contentLanguage.GroupName, 0,
                            baseContentOrigin.Content.fk_UNDA_Data_Obj_id_Web, 0,
                            baseContentOrigin.Content.Active.GetValueOrDefault(),
                            baseContentOrigin.Content.isPublic.GetValueOrDefault());
                        var newId = _contentPropertyService.InsertBaseContent(insertBaseContentCommand);
                        UpdateDataWithNewBase(contentProperty, oldId, newId, FieldKey.CoFi_ContentOrigin);
                    }
                }
            }

            if (contentProperty.BaseTypeList != null)
            {
                // Content types use the language's Type text as their name.
                foreach (var contentType in contentProperty.BaseTypeList.Contents.Where(c => c.Content.UNDA_Base_ContentType_id <= 0))
                {
                    foreach (var contentTypeLanguage in contentType.ContentLanguages)
                    {
                        var oldId = contentType.Content.UNDA_Base_ContentType_id;
                        var insertBaseContentCommand = BuildInsertBaseContentCommand(
                            contentType.Content.fk_CORE_Base_Client_id,
                            contentType.Content.UserID_Created.GetValueOrDefault(), 0, FieldKey.CoFi_ContentType,
                            contentTypeLanguage.fk_CORE_Code_Language_id, contentTypeLanguage.Type, 0,
                            contentType.Content.fk_UNDA_Data_Obj_id_Web, 0,
                            contentType.Content.Active.GetValueOrDefault(),
                            contentType.Content.isPublic.GetValueOrDefault());

                        var newId = _contentPropertyService.InsertBaseContent(insertBaseContentCommand);
                        UpdateDataWithNewBase(contentProperty, oldId, newId, FieldKey.CoFi_ContentType);
                    }
                }
            }

            if (contentProperty.BaseThemeList != null)
            {
                // Themes use the language's Theme text as their name.
                foreach (var contentTheme in contentProperty.BaseThemeList.Contents.Where(c => c.Content.UNDA_Base_ContentThemes_id <= 0))
                {
                    foreach (var contentThemeLanguage in contentTheme.ContentLanguages)
                    {
                        var oldId = contentTheme.Content.UNDA_Base_ContentThemes_id;
                        var insertBaseContentCommand = BuildInsertBaseContentCommand(
                            contentTheme.Content.fk_CORE_Base_Client_id,
                            contentTheme.Content.UserID_Created.GetValueOrDefault(), 0, FieldKey.CoFi_ContentTheme,
                            contentThemeLanguage.fk_CORE_Code_Language_id, contentThemeLanguage.Theme, 0,
                            contentTheme.Content.fk_UNDA_Data_Obj_id_Web, 0, contentTheme.Content.Active.GetValueOrDefault(),
                            contentTheme.Content.isPublic.GetValueOrDefault());

                        var newId = _contentPropertyService.InsertBaseContent(insertBaseContentCommand);
                        UpdateDataWithNewBase(contentProperty, oldId, newId, FieldKey.CoFi_ContentTheme);
                    }
                }
            }

            if (contentProperty.BaseTagList != null)
            {
                // Tags use the language's Tag text as their name.
                foreach (var contentTag in contentProperty.BaseTagList.Contents.Where(c => c.Content.UNDA_Base_ContentTags_id <= 0))
                {
                    foreach (var contentTagLanguage in contentTag.ContentLanguages)
                    {
                        var oldId = contentTag.Content.UNDA_Base_ContentTags_id;
                        var insertBaseContentCommand = BuildInsertBaseContentCommand(
                            contentTag.Content.fk_CORE_Base_Client_id,
                            contentTag.Content.UserID_Created.GetValueOrDefault(), 0, FieldKey.CoFi_ContentTag,
                            contentTagLanguage.fk_CORE_Code_Language_id, contentTagLanguage.Tag, 0,
                            contentTag.Content.fk_UNDA_Data_Obj_id_Web, 0, contentTag.Content.Active.GetValueOrDefault(),
                            contentTag.Content.isPublic.GetValueOrDefault());

                        var newId = _contentPropertyService.InsertBaseContent(insertBaseContentCommand);
                        UpdateDataWithNewBase(contentProperty, oldId, newId, FieldKey.CoFi_ContentTag);
                    }
                }
            }

            if (contentProperty.BaseProjectList != null)
            {
                // Projects use the language's ProjectName as their name.
                foreach (var contentTag in contentProperty.BaseProjectList.Contents.Where(c => c.Content.UNDA_Base_ContentProjects_id <= 0))
                {
                    foreach (var contentProjectLanguage in contentTag.ContentLanguages)
                    {
                        var oldId = contentTag.Content.UNDA_Base_ContentProjects_id;
                        var insertBaseContentCommand = BuildInsertBaseContentCommand(
                            contentTag.Content.fk_CORE_Base_Client_id,
                            contentTag.Content.UserID_Created.GetValueOrDefault(), 0, FieldKey.CoFi_ContentProject,
                            contentProjectLanguage.fk_CORE_Code_Language_id, contentProjectLanguage.ProjectName, 0,
                            contentTag.Content.fk_UNDA_Data_Obj_id_Web, 0, contentTag.Content.Active.GetValueOrDefault(),
                            contentTag.Content.isPublic.GetValueOrDefault());

                        var newId = _contentPropertyService.InsertBaseContent(insertBaseContentCommand);
                        UpdateDataWithNewBase(contentProperty, oldId, newId, FieldKey.CoFi_ContentProject);
                    }
                }
            }

            if (contentProperty.BaseDossierList != null)
            {
                // Dossiers use the language's DossierName as their name.
                foreach (var contentTag in contentProperty.BaseDossierList.Contents.Where(c => c.Content.UNDA_Base_ContentDossiers_id <= 0))
                {
                    foreach (var contentDossierLanguage in contentTag.ContentLanguages)
                    {
                        var oldId = contentTag.Content.UNDA_Base_ContentDossiers_id;
                        var insertBaseContentCommand = BuildInsertBaseContentCommand(
                            contentTag.Content.fk_CORE_Base_Client_id,
                            contentTag.Content.UserID_Created.GetValueOrDefault(), 0, FieldKey.CoFi_ContentDossier,
                            contentDossierLanguage.fk_CORE_Code_Language_id, contentDossierLanguage.DossierName, 0,
                            contentTag.Content.fk_UNDA_Data_Obj_id_Web, 0,
                            contentTag.Content.Active.GetValueOrDefault(),
                            contentTag.Content.isPublic.GetValueOrDefault());

                        var newId = _contentPropertyService.InsertBaseContent(insertBaseContentCommand);
                        UpdateDataWithNewBase(contentProperty, oldId, newId, FieldKey.CoFi_ContentDossier);
                    }
                }
            }

            if (contentProperty.BaseMeetingPlaceList != null)
            {
                // Meeting places use the language's MeetingPlace text as their name.
                foreach (var contentMeetingPlace in contentProperty.BaseMeetingPlaceList.Contents.Where(c => c.Content.UNDA_Base_ContentMeetingPlace_id <= 0))
                {
                    foreach (var contentMeetingPlaceLanguage in contentMeetingPlace.ContentLanguages)
                    {
                        var oldId = contentMeetingPlace.Content.UNDA_Base_ContentMeetingPlace_id;
                        var insertBaseContentCommand = BuildInsertBaseContentCommand(
                            contentMeetingPlace.Content.fk_CORE_Base_Client_id,
                            contentMeetingPlace.Content.UserID_Created.GetValueOrDefault(), 0,
                            FieldKey.CoFi_ContentMeetingPlace,
                            contentMeetingPlaceLanguage.fk_CORE_Code_Language_id,
                            contentMeetingPlaceLanguage.MeetingPlace, 0,
                            contentMeetingPlace.Content.fk_UNDA_Data_Obj_id_Web, 0,
                            contentMeetingPlace.Content.Active.GetValueOrDefault(),
                            contentMeetingPlace.Content.isPublic.GetValueOrDefault());

                        var newId = _contentPropertyService.InsertBaseContent(insertBaseContentCommand);
                        UpdateDataWithNewBase(contentProperty, oldId, newId, FieldKey.CoFi_ContentMeetingPlace);
                    }
                }
            }
        }

        /// <summary>
        /// Flattens the fields of all save commands and keeps those whose key equals fieldKey and
        /// whose Contents list is not null. From these it takes the items whose Id equals oldId.
        /// Because matching is scoped by field key, the same placeholder number under two different
        /// keys is replaced independently. ToList materializes the matches before they are mutated.
        /// </summary>
        private void UpdateDataWithNewBase(ContentPropertyImport contentProperty, int oldId, int newId,
            FieldKey fieldKey)
        {
            var itemsChange = contentProperty.SavePropertiesCommandList.SelectMany(p => p.Fields)
                .Where(f => f != null && f.FieldKey == fieldKey && f.Contents != null)
                .SelectMany(c => c.Contents).Where(i => i != null && i.Id == oldId).ToList();
            itemsChange.ForEach(c => c.Id = newId);
        }

        /// <summary>
        /// Copies each parameter onto the command one to one; isPublic ends up in IsPublish.
        /// </summary>
        private InsertBaseContentCommand BuildInsertBaseContentCommand(int clientId, int contactId,
            int contactLoginGroupId, FieldKey fieldKey, int languageId,
            string name, int objPageId, int objWebId, int structureId, bool active, bool isPublic)
        {
            var insertBaseContentCommand = new InsertBaseContentCommand
            {
                Active = active,
                ClientId = clientId,
                ContactId = contactId,
                ContactLoginGroupId = contactLoginGroupId,
                FieldKey = fieldKey,
                IsPublish = isPublic,
                LanguageId = languageId,
                Name = name,
                ObjPageId = objPageId,
                ObjWebId = objWebId,
                StructureId = structureId
            };
            return insertBaseContentCommand;
        }

        /// <summary>
        /// Both flags default to false when omitted. isPageLib selects GenerateXmlPageLib and
        /// ignores withPages; otherwise GenerateXml is called with true and withPages.
        /// </summary>
        public ActionResult GenerateEditor(int id, bool? isPageLib, bool? withPages)
        {
            isPageLib = isPageLib ?? false;
            withPages = withPages ?? false;
            var sXml = isPageLib.Value ? _objectXmlService.GenerateXmlPageLib(id) : _objectXmlService.GenerateXml(id, true, withPages.Value);
            // Uses one folder per object per minute, so two exports of id 42 in the same minute
            // write the same path, yyyyMMdd_HHmm_obj-42/42.xml, and the later export overwrites
            // the earlier one.
            var exportDir = Server.MapPath($"~/DataTransfer/Backend/{DateTime.Now:yyyyMMdd_HHmm}_obj-{id}/");
            if (!Directory.Exists(exportDir))
            {
                Directory.CreateDirectory(exportDir);
            }
            System.IO.File.WriteAllText($"{exportDir}{id}.xml", sXml);
            // Returns the same XML text that was written to disk, with content type text/xml.
            return Content(sXml, "text/xml");
        }

        public async Task<ActionResult> EditorImport()
        {
            var logger = LogManager.GetCurrentClassLogger();
            // At least one uploaded file is required; otherwise the action returns Success false
            // with "no upload file".
            var file = Request.Files.Count > 0 ? Request.Files[0] : null;
            if (Request.Files.Count > 0 && file != null)
            {
                // read posted form value
                var id = Request.Form["id"];
                // read posted xml file name
                var xmlname = Request.Form["xmlname"];
                if (!String.IsNullOrEmpty(xmlname))
                {
                    // GetFileName keeps only the final name segment, so the XML is saved directly
                    // inside Xml/Object.
                    xmlname = Path.GetFileName(xmlname);
                }
                // read posted contactId
                var contactId = Request.Form["contactId"] ?? "0";
                var isPreview = Request.Form["isPreview"] == "true";
                var pageId = 0;
                // pageId stays 0 when the posted id is missing or not an integer.
                int.TryParse(id, out pageId);

                // Math.Abs keeps negative ids from producing a doubled dash, so id -5 maps to a
                // folder ending obj-5.
                var dataLogDir = Server.MapPath($"~/DataTransfer/Frontend/{DateTime.Now:yyyyMMdd_HHmm}_obj-{Math.Abs(pageId)}/");
                if (!Directory.Exists(dataLogDir))
                {
                    Directory.CreateDirectory(dataLogDir);
                }
                var objectPath = Server.MapPath("~/Xml/Object/");

                if (!Directory.Exists(objectPath))
                    Directory.CreateDirectory(objectPath);

                // When no xmlname is posted, nothing is saved, and the import reads an existing
                // obj_{pageId}.xml from Xml/Object.
                string xmlFile = $"{Server.MapPath("~/Xml/Object/")}obj_{pageId}.xml";
                if (!String.IsNullOrEmpty(xmlname))
                {
                    xmlFile = $"{Server.MapPath("~/Xml/Object/")}{xmlname}";
                    // The first posted file is saved as the object XML, and a copy goes to the log
                    // folder, overwriting any file with the same name there.
                    file.SaveAs(xmlFile);
                    System.IO.File.Copy(xmlFile, dataLogDir+xmlname, true);
                }

                var import = new ImportObjectXml(xmlFile, pageId) { ContentPropertyService = _contentPropertyService, IsPreview = isPreview };
                // Scans every posted file, including the first. Only names ending in .zip or .zip1
                // are saved into Xml and copied to the log folder.
                for (int i = 0; i < Request.Files.Count; i++)
                {
                    var zipFile = Request.Files[i];
                    if (zipFile != null && (zipFile.FileName.EndsWith(".zip", StringComparison.CurrentCultureIgnoreCase) || zipFile.FileName.EndsWith(".zip1", StringComparison.CurrentCultureIgnoreCase)))
                    {
                        var zipName = Path.GetFileName(zipFile.FileName);
                        var zipFilename = Path.Combine(Server.MapPath("~/Xml"), zipName);
                        zipFile.SaveAs(zipFilename);
                        System.IO.File.Copy(zipFilename, dataLogDir+zipName, true);

                        ExtracImages(zipFile, logger, zipFilename);
                    }
                }

                // Start must finish before GetNewPageId, PageListPublish and ParentPageObjId are
                // read below.
                await import.Start(contactId);
                // SetPageName returns an empty string when the import produced no new page id. In
                // that case the URL is built from the existing page pageId instead.
                var pageUrl = SetPageName(import.GetNewPageId(), isPreview);
                if (String.IsNullOrEmpty(pageUrl))
                {
                    var cuPageObj = new Obj(pageId);
                    // Outside preview mode this undoes the prefix that SetPageName adds for
                    // previews, turning "/preview_news/" into "/news/" and clearing navigable.
                    if (!isPreview && cuPageObj.Properties["path"].Value.StartsWith("/preview_"))
                    {
                        cuPageObj.Properties["path"].Value = cuPageObj.Properties["path"].Value.Replace("/preview_", "/");
                        cuPageObj.Properties["navigable"].Value = "";

                    }
                    pageUrl = $"{cuPageObj.Properties["path"].Value}{cuPageObj.Properties["filename"].Value}";
                }



                // The content-property import runs after the object import. Its page ids are
                // merged with the import's PageListPublish without duplicates, and the merged list
                // is what gets published.
                var affectedContentPropertyPageList = ImportContentProperty();
                foreach (var objId in import.PageListPublish)
                {
                    if (!affectedContentPropertyPageList.Contains(objId)) affectedContentPropertyPageList.Add(objId);
                }
                

                // Moves the page detail path to the published state only for a real import of an
                // existing positive page id. A contact id that cannot be parsed becomes 0.
                if (!isPreview && pageId > 0)
                {
                    var contId = 0;
                    int.TryParse(contactId, out contId);
                    _contentPropertyService.UpdatePublishListPageDetailPathToPublish(0, contId, pageId);
                }

                // Records the last editing user before the merged page list is published. Both log
                // lists are then written at Debug level before End is called.
                UpdateModifiedInfo(pageId, contactId);
                import.Publish(affectedContentPropertyPageList);
                logger.Debug(string.Join("\n", import.LogList.ToArray()));
                logger.Debug(string.Join("\n", import.ErrorList.ToArray()));
                import.End();

                string parentPageUrl = "";
                // A parent page URL is built only when the import reports a positive parent object
                // id; otherwise it stays empty.
                if (import.ParentPageObjId > 0)
                {
                    var parentPageObj = new Obj(import.ParentPageObjId);
                    parentPageUrl = $"{parentPageObj.Properties["path"].Value}{parentPageObj.Properties["filename"].Value}";
                }
                // ObjID echoes the raw posted id string. Log and ErrorLog join their entries with
                // " - ".
                return Json(new { Success = true, ObjID = Request.Form["id"], NewObjId = import.GetNewPageId(), Message = "file saved to server", Log = string.Join(" - ", import.LogList.ToArray()), ErrorLog = string.Join(" - ", import.ErrorList.ToArray()), pageUrl= pageUrl , parentPageUrl= parentPageUrl });
            }
            return Json(new { Success = false, Message = "no upload file" });
        }

        /// <summary>
        /// Only .zip1 archives are unpacked, into the folder above the application root. Plain .zip
        /// uploads stay in Xml without being extracted.
        /// </summary>
        private void ExtracImages(HttpPostedFileBase zipFile, Logger logger, string zipFilename)
        {
            if (zipFile.FileName.EndsWith(".zip1", StringComparison.CurrentCultureIgnoreCase))
            {
                try
                {
                    logger.Debug("Before unzip image: {0}", zipFilename);

                    var imageFilename = Server.MapPath("~/../");
                    logger.Debug("Unzip path {0}", imageFilename);
                    _xmlService.ExtractAll(zipFilename, imageFilename);

                    // After a successful extraction, the archive is moved into Xml/Archive.
                    System.IO.File.Move(zipFilename, Path.Combine(Server.MapPath("~/Xml/Archive/"), Path.GetFileName(zipFilename)));
                }
                catch (Exception e)
                {
                    // Any failure in extracting or moving is logged and swallowed, so the import
                    // request continues.
                    logger.Error("Unzip images error: {0}",e.Message); 
                }
            }
        }

        /// <summary>
        /// The last user is updated only when the contact string parses as an integer. The default
        /// "0" parses, so a request without a contactId records user 0.
        /// </summary>
        private void UpdateModifiedInfo(int pageId, string sContactId)
        {
            int contactId = 0;
            if (int.TryParse(sContactId, out contactId))
            {
                _dataService.UpdateLastUser(pageId, contactId);
            }
        }

        public ActionResult GenerateLibrary(int id)
        {
            return Content("");
        }

        /// <summary>
        /// Renames the newly imported page from its caption and returns its path plus filename. An
        /// empty string tells EditorImport to fall back to the original page.
        /// </summary>
        private string SetPageName(int objId, bool isPreview)
        {
            if (objId == 0)
            {
                return "";
            }
            var cuPageObj = new Obj(objId);
            string sCaption = $"{cuPageObj.Caption}";
            // The normalized caption, with runs of '-' collapsed to one, becomes ObjName. The
            // filename below uses the raw caption instead.
            sCaption = ContentUpdate.Utility.ReplaceCharacter(sCaption).ReplaceMultiCharactersToOne('-');


            cuPageObj.ObjName = sCaption;
            //Eintrag in einer Sprache
            string sSingleLanguageCaption = cuPageObj.Caption;
            // The Caption property's language type decides whether the caption is written once for
            // the default language or once for each of the page's languages.
            int iLangType = cuPageObj.Properties["Caption"].LangType;
            int iDefaultLangId = UtilCommon.GetDefaultLanguage();
            if (iLangType == (int)PropertyLanguageTypes.SingleLanguage ||
                iLangType == (int)PropertyLanguageTypes.DefaultLanguage)
            {
                cuPageObj.LanguageCode = iDefaultLangId; // sprache festlegen, da es eine einsprachige Seite ist
                cuPageObj.Caption = sSingleLanguageCaption; // und den Caption dazu 
                // For single-language pages, the page caption records for the default language are
                // deleted after the caption is set.
                ContentUpdate.Utility.DeletePageCaptions(cuPageObj.Id, iDefaultLangId); //und pageCaption-Datensatz löschen
            }
            else
            {
                //mehrsprachig
                foreach (Language language in (cuPageObj.Languages))
                {
                    cuPageObj.LanguageCode = language.Id;
                    cuPageObj.Caption = sSingleLanguageCaption;
                }
            }
            // The filename pattern is lowercased, and the raw caption is prepended when the
            // pattern has no [name] token. For example, caption "News" with pattern "_[id].html"
            // on page 57 becomes "News_[id].html" and then "News_57.html".
            var sFilename = cuPageObj.Properties["Filename"].Value.ToLower();
            if (sFilename.IndexOf("[name]", StringComparison.InvariantCultureIgnoreCase) < 0)
            {
                sFilename = sSingleLanguageCaption + sFilename;
            }
            sFilename = sFilename.Replace("[id]", cuPageObj.Id.ToString());
            sFilename = sFilename.Replace("[name]", sSingleLanguageCaption.Trim());

            // With parent pages, [parentname] takes the ObjName of ParentPages[1]. Without them,
            // "[parentname]_" is removed first so that no leading underscore is left; for example,
            // "[parentname]_[name]" becomes "News".
            if (cuPageObj.ParentPages.Count != 0)
                sFilename = sFilename.Replace("[parentname]", cuPageObj.ParentPages[1].ObjName);
            else
            {
                sFilename = sFilename.Replace("[parentname]_", "");
                sFilename = sFilename.Replace("[parentname]", "");
            }

            // The language code is reset to 0 before Filename is written. BuildPagename receives
            // the built name and the page id.
            cuPageObj.LanguageCode = 0;
            cuPageObj.Properties["Filename"].Value = UtilCommon.BuildPagename(sFilename, null, cuPageObj.Id);
            if (isPreview)
            {
                // Leading slashes are trimmed before the prefix is added, so "/news/" becomes
                // "/preview_news/". navigable is set to "false" for previews.
                cuPageObj.Properties["path"].Value = $"/preview_{cuPageObj.Properties["path"].Value.TrimStart("/".ToCharArray())}";
                cuPageObj.Properties["navigable"].Value = "false";
            }

            // Each child page's filename becomes the parent's raw caption followed by its own
            // Filename, passed through BuildPagename with the child's id. Any non-blank child
            // property containing "[id]" has it replaced by the child's id.
            if (cuPageObj.Pages.Count > 0)
            {
                foreach (Obj page in (cuPageObj.Pages))
                {
                    string sPageFileName = sSingleLanguageCaption + page.Properties["Filename"].Value;
                    page.Properties["Filename"].Value = UtilCommon.BuildPagename(sPageFileName, null, page.Id);

                    foreach (CUProperty property in page.Properties)
                    {
                        if (!String.IsNullOrWhiteSpace(property.Value))

                            if (property.Value.IndexOf("[id]", StringComparison.OrdinalIgnoreCase) >= 0)
                                property.Value = property.Value.Replace("[id]", page.Id.ToString());
                    }
                }
            }

            // Builds the page URL from the path and filename properties, as EditorImport does for
            // its fallback page.
            return $"{cuPageObj.Properties["path"].Value}{cuPageObj.Properties["filename"].Value}";
        }
    }
}
