/*
 * Stores and loads an object's full content properties as XML files under the web app's Xml
 * folder, falling back to the database through IDataService when no usable file exists, and
 * imports zip packages dropped into that folder. LoadProperty tries the file named by
 * GetXmlPropertyFileName, then the bare object id, then the database; CleanUpBySelection keeps
 * only the property row whose isSelectionDefinition flag matches. SavePropertyToXml merges in the
 * opposite-selection data loaded through LoadProperty before writing, so the file carries both
 * flag values when the other one can be loaded. LoadXmlToContentProperty extracts each zip, reads
 * JSON commands and base-content XML, then clears the work folders and archives the zip. Every
 * path is resolved through HttpContext.Current, so these calls need a live request context.
 */
using Ionic.Zip;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Data;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Xml;
using Renmenex.ContentProperty.Services.Dto;
using Newtonsoft.Json;
using NLog;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Web;
using System.Xml.Serialization;

namespace Renmenex.ContentProperty.Services
{
    public class XmlService : IXmlService
    {
        private readonly IDataService _dataService;
        /// <summary>
        /// Folder under the web root, resolved with Server.MapPath, that holds both the property
        /// XML files and the incoming zip packages.
        /// </summary>
        private readonly string _xmlFolder = "Xml";
        private static readonly Logger _logger = LogManager.GetCurrentClassLogger();

        public XmlService(IDataService dataService)
        {
            _dataService = dataService;
        }

        /// <summary>
        /// Returns false only when an exception reaches this catch, for example from
        /// PublishObjFullData. Errors that SavePropertyToXml catches itself are logged there, and
        /// this still returns true.
        /// </summary>
        public bool CreatePropertyXmlFile(int objId, bool isSelectionDefinition)
        {
            try
            {
                var objFullData = _dataService.PublishObjFullData(objId, true);

                SavePropertyToXml(objFullData, isSelectionDefinition);

                return true;
            }
            catch (Exception ex)
            {
                _logger.Error("CreatePropertyXmlFile({0}) {1}", objId, ex.Message);

                return false;
            }
        }

        /// <summary>
        /// A non-empty filename overrides the computed name. A missing file deserializes to null,
        /// and CleanUpBySelection then returns null, so "no file" and "no matching row" both give
        /// null, as does any logged exception.
        /// </summary>
        public ObjFullPropertyDto LoadPropertyFromXml(int objId, bool isSelectionDefinition, int parentPageId = 0, string filename = "")
        {
            ObjFullPropertyDto fullProperty = null;
            try
            {
                string propertyNameFile = string.IsNullOrEmpty(filename) ? GetXmlPropertyFileName(objId, parentPageId) : filename;

                fullProperty = this.FromXml<ObjFullPropertyDto>(propertyNameFile);

                fullProperty = CleanUpBySelection(fullProperty, isSelectionDefinition);
            }
            catch (Exception ex)
            {
                _logger.Error("LoadPropertyFromXml({0}) {1}", objId, ex.Message);
            }

            return fullProperty;
        }

        /// <summary>
        /// Reads straight from the database with the same selection trimming; any exception is
        /// logged and gives null.
        /// </summary>
        public ObjFullPropertyDto LoadPropertyFromDatabase(int objId, bool isSelectionDefinition)
        {
            try
            {
                return CleanUpBySelection(_dataService.PublishObjFullData(objId, true), isSelectionDefinition);
            }
            catch (Exception ex)
            {
                _logger.Error("LoadPropertyFromDatabase({0}) {1}", objId, ex.Message);
            }
            
            return null;
        }

        /// <summary>
        /// With objId 42 and parentPageId 7, this tries "7-42.xml", then "42.xml", then the
        /// database. With parentPageId 0, the first name is already "42", so the fallback checks
        /// the same file again.
        /// </summary>
        public ObjFullPropertyDto LoadProperty(int objId, bool isSelectionDefinition, int parentPageId = 0)
        {
            string fileName = GetXmlPropertyFileName(objId, parentPageId);

            ObjFullPropertyDto dto = null;

            if (ExistPropertyXmlFile(fileName))
            {
                // LoadPropertyFromXml recomputes the same file name from objId and parentPageId.
                dto = LoadPropertyFromXml(objId, isSelectionDefinition, parentPageId);
            }
            else
            {
                // Fallback one more time to FrontendId (objId as filename)
                fileName = objId.ToString();

                if (ExistPropertyXmlFile(fileName))
                    dto = LoadPropertyFromXml(objId, isSelectionDefinition, parentPageId, fileName);
            }
            // A file that exists but yields null, because no row has the requested flag, also
            // falls back to the database.
            if (dto == null || dto.Properties == null || dto.Properties.Count == 0)
                dto = LoadPropertyFromDatabase(objId, isSelectionDefinition);

            return dto;
        }

        /// <summary>
        /// Returns true on every path, including null input and caught exceptions. Failures show
        /// only in the log, and a failure before ToXml leaves the old file untouched.
        /// </summary>
        public bool SavePropertyToXml(ObjFullPropertyDto fullProperty, bool isSelectionDefinition, int parentPageId = 0)
        {
            if (fullProperty != null && fullProperty.Properties != null && fullProperty.Properties.Count > 0)
            {
                try
                {
                    // A null foreign key becomes 0, so the file is named "0" (or parent-scoped
                    // with that id).
                    int propertyObjId = fullProperty.Properties[0].fk_UNDA_Data_Obj_id.HasValue ? fullProperty.Properties[0].fk_UNDA_Data_Obj_id.Value : 0;

                    // This can read the very file about to be overwritten. Trimmed to the opposite
                    // flag, it supplies the other variant's rows, so rewriting one variant keeps
                    // the other.
                    var otherFullProperty = LoadProperty(propertyObjId, !isSelectionDefinition, parentPageId);

                    if (otherFullProperty != null && otherFullProperty.Properties != null && otherFullProperty.Properties.Count > 0)
                    {
                        // Only the single row left by CleanUpBySelection is added, giving at most
                        // two property rows per file. All the child lists must be non-null here,
                        // or AddRange throws and the save is skipped.
                        fullProperty.Properties.Add(otherFullProperty.Properties[0]);
                        fullProperty.PropertiesLangs.AddRange(otherFullProperty.PropertiesLangs);
                        // Accesses and AccessRights are not tied to a property row, so the other
                        // set is used only when the input has none, and the two are never
                        // combined.
                        if (fullProperty.Accesses.Count == 0)
                            fullProperty.Accesses.AddRange(otherFullProperty.Accesses);
                        if (fullProperty.AccessRights.Count == 0)
                            fullProperty.AccessRights.AddRange(otherFullProperty.AccessRights);
                        fullProperty.AppointmentInviteds.AddRange(otherFullProperty.AppointmentInviteds);
                        fullProperty.AppointmentOptionals.AddRange(otherFullProperty.AppointmentOptionals);
                        fullProperty.Authors.AddRange(otherFullProperty.Authors);
                        fullProperty.Dossiers.AddRange(otherFullProperty.Dossiers);
                        fullProperty.MeetingPlaces.AddRange(otherFullProperty.MeetingPlaces);
                        fullProperty.Origins.AddRange(otherFullProperty.Origins);
                        fullProperty.Projects.AddRange(otherFullProperty.Projects);
                        fullProperty.Publishers.AddRange(otherFullProperty.Publishers);
                        fullProperty.Responsibles.AddRange(otherFullProperty.Responsibles);
                        fullProperty.Tags.AddRange(otherFullProperty.Tags);
                        fullProperty.Themes.AddRange(otherFullProperty.Themes);
                        fullProperty.Types.AddRange(otherFullProperty.Types);
                    }

                    // Uses the same name rule as LoadProperty, so a later LoadProperty with the
                    // same ids finds this file first.
                    string fileName = GetXmlPropertyFileName(propertyObjId, parentPageId);

                    this.ToXml(fullProperty, fileName);
                }
                catch (Exception e)
                {
                    _logger.Error("SavePropertyToXml({0}) {1}", fullProperty.Properties[0].fk_UNDA_Data_Obj_id, e.Message);
                }
            }
            else
            {
                _logger.Error("SavePropertyToXml: input is null");
            }
            return true;
        }

        /// <summary>
        /// Each top-level zip becomes one ContentPropertyImport. A zip that fails is logged, its
        /// work folders are removed, and it stays in place, so the next call retries it while the
        /// other zips still import.
        /// </summary>
        public List<ContentPropertyImport> LoadXmlToContentProperty()
        {
            const string commandExtension = ".json";

            var result = new List<ContentPropertyImport>();

            try
            {
                string path = HttpContext.Current.Server.MapPath(string.Format("~/{0}", _xmlFolder));
                string pathBase = Path.Combine(path, "Base");
                string pathCommand = Path.Combine(path, "Command");
                string pathArchive = Path.Combine(path, "Archive");
                string pathError = Path.Combine(path, "Error");

                var zipFiles = Directory.GetFiles(path, "*.zip", SearchOption.TopDirectoryOnly);

                foreach (var zipFile in zipFiles)
                {
                    var importedFile = new ContentPropertyImport();

                    try
                    {
                        // These folders are recreated for every zip because the end of each
                        // iteration deletes Base and Command.
                        CreateDirectoryIfNotExist(pathArchive);
                        CreateDirectoryIfNotExist(pathBase);
                        CreateDirectoryIfNotExist(pathCommand);

                        // Dezip files
                        ExtractInsideFolder(zipFile, path);

                        // SavePropertiesCommand                    
                        var jsonFiles = Directory.GetFiles(pathCommand, $"*{commandExtension}", SearchOption.TopDirectoryOnly);

                        foreach (var jsonFile in jsonFiles)
                        {
                            var saveObjContentPropertiesCommand = DeserializeJson<SaveObjContentPropertiesCommand>(jsonFile);
                            string filename = Path.GetFileNameWithoutExtension(jsonFile) ?? string.Empty;

                            // if we dont have a id, try to get id from filename
                            if ((saveObjContentPropertiesCommand.ObjId == null || saveObjContentPropertiesCommand.ObjId <= 0) && filename.Contains("-"))
                            {
                                saveObjContentPropertiesCommand.ObjId = _dataService.GetObjIdByFrontendId(saveObjContentPropertiesCommand.ClientId, filename);
                            }

                            importedFile.SavePropertiesCommandList.Add(saveObjContentPropertiesCommand);
                        }

                        // Base                    
                        importedFile.BaseOriginList = this.FromXml<BaseContentList<BaseContentOrigin, BaseContentOriginLang>>(
                            XmlContentHelper.GetBaseContentTableName(FieldKey.CoFi_ContentOrigin), "Base");

                        importedFile.BaseTypeList = this.FromXml<BaseContentList<BaseContentType, BaseContentTypeLang>>(
                            XmlContentHelper.GetBaseContentTableName(FieldKey.CoFi_ContentType), "Base");

                        importedFile.BaseThemeList = this.FromXml<BaseContentList<BaseContentThemes, BaseContentThemesLang>>(
                            XmlContentHelper.GetBaseContentTableName(FieldKey.CoFi_ContentTheme), "Base");

                        importedFile.BaseTagList = this.FromXml<BaseContentList<BaseContentTags, BaseContentTagsLang>>(
                            XmlContentHelper.GetBaseContentTableName(FieldKey.CoFi_ContentTag), "Base");

                        importedFile.BaseProjectList = this.FromXml<BaseContentList<BaseContentProjects, BaseContentProjectsLang>>(
                            XmlContentHelper.GetBaseContentTableName(FieldKey.CoFi_ContentProject), "Base");

                        importedFile.BaseDossierList = this.FromXml<BaseContentList<BaseContentDossiers, BaseContentDossiersLang>>(
                            XmlContentHelper.GetBaseContentTableName(FieldKey.CoFi_ContentDossier), "Base");

                        importedFile.BaseMeetingPlaceList = this.FromXml<BaseContentList<BaseContentMeetingPlace, BaseContentMeetingPlaceLang>>(
                            XmlContentHelper.GetBaseContentTableName(FieldKey.CoFi_ContentMeetingPlace), "Base");

                        // Deleting the work folders before the next zip keeps one package's files
                        // from being read as part of the next.
                        Directory.Delete(pathBase, true);
                        Directory.Delete(pathCommand, true);

                        // Add to final result set
                        result.Add(importedFile);

                        if (File.Exists(zipFile))
                        {
                            try
                            {
                                // An archived zip with the same name is deleted first because
                                // File.Move will not overwrite. If the move fails, the import is
                                // still returned, but the zip stays and is read again next call.
                                var zipFileArchive = Path.Combine(pathArchive, Path.GetFileName(zipFile));
                                if (File.Exists(zipFileArchive)) File.Delete(zipFileArchive); // Overwrite old file
                                File.Move(zipFile, zipFileArchive); // Move Zip to Archive
                            }
                            catch (Exception extended)
                            {
                                _logger.Error("SaveXmlToProperty - File.Move ({0}): {1}", zipFile, extended.Message);
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        _logger.Error("SaveXmlToProperty - ({0}): {1}", zipFile, ex.Message);

                        // Cleanup runs only for folders that exist, since the failure may have
                        // come before they were created or after they were deleted.
                        if (Directory.Exists(pathBase)) Directory.Delete(pathBase, true);
                        if (Directory.Exists(pathCommand)) Directory.Delete(pathCommand, true);
                    }
                }
            }
            catch (Exception ex)
            {
                // Catches failures before the loop, such as a missing Xml folder or no
                // HttpContext, and returns whatever was collected so far, possibly an empty list.
                _logger.Error("SaveXmlToProperty: {0}", ex.Message);
            }

            return result;
        }

        public bool ExistPropertyXmlFile(string name, string extendPath = null)
        {
            return File.Exists(GetXmlFilePath(name, extendPath));
        }

        /// <summary>
        /// (42, 7) gives "7-42" and (42, 0) gives "42". With objId 0 and parentPageId 7, there is
        /// no separator, giving "70".
        /// </summary>
        public string GetXmlPropertyFileName(int objId, int parentPageId)
        {
            string seperator = objId > 0 && parentPageId != 0 ? "-" : "";
            return parentPageId != 0 ? string.Format("{0}{1}{2}", parentPageId, seperator, objId) : string.Format("{0}", objId);
        }

        /// <summary>
        /// A missing file yields default(T), null for class types, instead of throwing.
        /// </summary>
        public T FromXml<T>(string name, string extendPath = null)
        {
            var xmlFile = GetXmlFilePath(name, extendPath);

            return DeserializeXml<T>(xmlFile);
        }

        /// <summary>
        /// Does nothing for a blank name or null dto, creates the folder when needed, and replaces
        /// any existing file of that name.
        /// </summary>
        public void ToXml<T>(T dto, string name, string extendPath = null)
        {
            if (string.IsNullOrWhiteSpace(name) || dto == null) return;

            var path = HttpContext.Current.Server.MapPath(string.Format("~/{0}", _xmlFolder));
            path = string.IsNullOrWhiteSpace(extendPath) ? path : Path.Combine(path, extendPath);

            if (!Directory.Exists(path))
                Directory.CreateDirectory(path);

            var xmlFile = Path.Combine(path, string.Format("{0}.xml", name));
            var xmlString = SerializeObject(dto);

            File.WriteAllText(xmlFile, xmlString);
        }

        private string GetXmlFilePath(string name, string extendPath = null)
        {
            var path = string.IsNullOrWhiteSpace(extendPath) ? _xmlFolder : Path.Combine(_xmlFolder, extendPath);
            var webRootfolder = HttpContext.Current.Server.MapPath(string.Format("~/{0}", path));

            return Path.Combine(webRootfolder, string.Format("{0}.xml", name));
        }

        private static string SerializeObject<T>(T toSerialize)
        {
            // Uses the runtime type, so a derived object is written with its own members, while
            // DeserializeXml reads back as typeof(T).
            var xmlSerializer = new XmlSerializer(toSerialize.GetType());

            using (var textWriter = new StringWriter())
            {
                xmlSerializer.Serialize(textWriter, toSerialize);
                return textWriter.ToString();
            }
        }

        private static T DeserializeXml<T>(string xmlFilePath)
        {
            var result = default(T);

            if (!File.Exists(xmlFilePath))
                return result;

            using (TextReader textReader = new StreamReader(xmlFilePath))
            {
                var xmlSerializer = new XmlSerializer(typeof(T));
                result = (T)xmlSerializer.Deserialize(textReader);
            }

            return result;
        }

        /// <summary>
        /// Same contract as DeserializeXml: a missing file gives default(T). The whole file is read
        /// into memory and parsed by Newtonsoft.Json.
        /// </summary>
        private static T DeserializeJson<T>(string jsonFilePath)
        {
            var result = default(T);

            if (!File.Exists(jsonFilePath))
                return result;

            using (TextReader textReader = new StreamReader(jsonFilePath))
            {
                result = JsonConvert.DeserializeObject<T>(textReader.ReadToEnd());
            }

            return result;
        }

        private void CreateDirectoryIfNotExist(string path)
        {
            if (!Directory.Exists(path))
                Directory.CreateDirectory(path);
        }

        public void ExtractAll(string filepath, string dest)
        {
            ExtractInsideFolder(filepath, dest);
        }

        /// <summary>
        /// Every entry is checked before anything is written, so one entry escaping the folder
        /// aborts the whole zip with an IOException and leaves nothing extracted. With dest
        /// "C:\site\Xml", the base is "C:\site\Xml\", and an entry "..\Xml2\a.xml" resolves to
        /// "C:\site\Xml2\a.xml". That path fails the prefix test because of the trailing separator.
        /// </summary>
        private static void ExtractInsideFolder(string filepath, string dest)
        {
            var baseFolder = Path.GetFullPath(string.IsNullOrEmpty(dest) ? Directory.GetCurrentDirectory() : dest)
                .TrimEnd(Path.DirectorySeparatorChar, Path.AltDirectorySeparatorChar) + Path.DirectorySeparatorChar;

            using (ZipFile zip = Ionic.Zip.ZipFile.Read(filepath))
            {
                foreach (ZipEntry entry in zip)
                {
                    var target = Path.GetFullPath(Path.Combine(baseFolder, entry.FileName));
                    if (!target.StartsWith(baseFolder, StringComparison.OrdinalIgnoreCase))
                        throw new IOException(string.Format("Zip entry '{0}' lies outside the target folder.", entry.FileName));
                }

                // Existing files from an earlier package are overwritten without warning.
                zip.ExtractAll(dest, ExtractExistingFileAction.OverwriteSilently);
            }
        }

        /// <summary>
        /// Changes the passed object in place and returns it. With rows 10 (flag false) and 11
        /// (flag true) and isSelectionDefinition true, only row 11 and the child rows keyed to 11
        /// remain. The result is null when the input or Properties is null, or when no row has the
        /// flag. Accesses and AccessRights are never trimmed, and every child list must be
        /// non-null.
        /// </summary>
        public ObjFullPropertyDto CleanUpBySelection(ObjFullPropertyDto fullProperty, bool isSelectionDefinition)
        {
            if (fullProperty != null && fullProperty.Properties != null)
            {
                // If several rows share the flag, the first one decides which id survives, and the
                // rest are removed with their children.
                var property = fullProperty.Properties.FirstOrDefault(p => p.isSelectionDefinition == isSelectionDefinition);

                if (property != null)
                {
                    int propertyId = property.UNDA_Data_ObjContent_Properties_id;

                    fullProperty.Properties.RemoveAll(p => p.UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.PropertiesLangs.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.AppointmentInviteds.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.AppointmentOptionals.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Authors.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Dossiers.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.MeetingPlaces.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Origins.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Projects.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Publishers.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Responsibles.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Tags.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Themes.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);
                    fullProperty.Types.RemoveAll(p => p.fk_UNDA_Data_ObjContent_Properties_id != propertyId);

                    return fullProperty;
                }
            }

            return null;
        }
    }
}
