/*
 * An MVC controller whose actions all answer with JSON for content-property work: importing
 * calendar appointments from uploaded CSV files, listing page types and meeting places for a
 * widget, inserting base content, saving content properties and copying them from one object to
 * another. The import action saves each upload into a timestamped folder and reads it through the
 * ODBC text driver. It checks each row against existing content and passes new rows to
 * ImportCalendar, then deletes the folder. Saving branches on intranet mode: outside it, the
 * action also records user access, a publish-list document and relation statuses; in intranet mode
 * it writes the command to a JSON file. The services arrive through the constructor, while the XML
 * service and the logger sit in static fields that every instance shares.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Data;
using System.Data.Odbc;
using System.Data.OleDb;
using System.IO;
using System.Linq;
using System.Web;
using System.Web.Mvc;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Code;
using Renmenex.ContentProperty.Domain.Data;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using Renmenex.ContentProperty.Services.Dto;
using Renmenex.ContentProperty.Web.Dto;
using Renmenex.ContentProperty.Web.Lib;
using Renmenex.ContentUpdate;
using Newtonsoft.Json;
using NLog;
using Renmenex.ContentProperty.Services;

namespace Renmenex.ContentProperty.Web.Controllers
{
    public class ContentController : Controller
    {
        #region "Variables..."

        private readonly IContentPropertyService _contentPropertyService;
        private readonly IBaseContentPropertyService _baseContentPropertyService;
        /// <summary>
        /// Static, so every time a controller is constructed it overwrites this single reference
        /// that all instances and the static members share.
        /// </summary>
        private static IXmlService _xmlService;
        #endregion

        #region "Constructors..."
        public ContentController(IContentPropertyService contentPropertyService, IBaseContentPropertyService baseContentPropertyService, IXmlService xmlService)
        {
            _contentPropertyService = contentPropertyService;
            _baseContentPropertyService = baseContentPropertyService;
            _xmlService = xmlService;
        }
        #endregion

        #region "Import..."

        /// <summary>
        /// Reads the import settings from the posted form. Fields that are missing or unparsable
        /// become 0 or false, and the validation below catches those values. The action returns
        /// counts of imported and already existing appointments across all uploaded files. A
        /// failure anywhere outside the per-row handling ends the whole request with a generic
        /// error message.
        /// </summary>
        public JsonResult Import()
        {
            var result = new ResultDto { IsSuccess = false };
            var deletedIds =new List<int>();
            try
            {
                var clientId = GetFormInt("clientId");
                // The configured default contact wins. If the setting is absent, unparsable or 0,
                // the contact is resolved from the client id instead.
                var contactId = 0;
                if(System.Configuration.ConfigurationManager.AppSettings["DefaultImportContactId"]!=null)
                    int.TryParse(System.Configuration.ConfigurationManager.AppSettings["DefaultImportContactId"], out contactId);
                if (contactId == 0) {
                    contactId = SecurityHelper.GetContactId(clientId);
                }
                var contentListId = GetFormInt("contentListId");
                var languageId = GetFormInt("languageId");
                var librayId = GetFormInt("librayId");
                var propertyBasicId = GetFormInt("propertyBasicId");
                var objWebId = GetFormInt("objWebId");
                var meetingPlaceId = GetFormInt("meetingPlaceId");
                var isPublish = GetFormBool("isPublish");
                var isDeleteSameLocation = GetFormBool("isDeleteSameLocation");

                if (contentListId == 0) result.Message = "ContentListId is 0";
                else if (librayId == 0) result.Message = "Please select content type to import";
                else
                {
                    if (Request.Files.Count == 0) result.Message = "Kein File ausgewählt";
                    else
                    {
                        var countDataRow = 0;
                        var countSuccessImports = 0;
                        var countExistsImports = 0;

                        // Deletion runs once, before any file is read. The deleted ids are kept so
                        // they can be published again after the import.
                        if (isDeleteSameLocation && meetingPlaceId>0)
                        {
                            deletedIds = _contentPropertyService.DeleteByMeetingPlace(clientId, meetingPlaceId);
                        }

                        foreach (string file in Request.Files)
                        {
                            var fileContent = Request.Files[file];
                            if (fileContent != null && fileContent.ContentLength > 0)
                            {
                                var subPath = "";
                                try
                                {
                                    // A timestamp down to fractions of a second gives each upload
                                    // its own folder, so the driver sees only this file as its
                                    // table.
                                    var folderName = DateTime.Now.ToString("yyyy-MM-dd-HHmmssFFF");
                                    subPath = Server.MapPath(folderName);
                                    if (!Directory.Exists(subPath)) Directory.CreateDirectory(subPath);

                                    // schema.ini is the Microsoft Text Driver's per-folder
                                    // description of column formats. Copying it next to temp.csv
                                    // makes the driver read the columns that way.
                                    if (System.IO.File.Exists(Server.MapPath("schema.ini")))
                                    {
                                        System.IO.File.Copy(Server.MapPath("schema.ini"),
                                           Path.Combine(subPath, "schema.ini"), true);
                                    }


                                    var fileName = string.Format("{0}\\temp.csv", subPath);
                                    fileContent.SaveAs(fileName);
                                    // DBQ points at the folder, not the file. The driver exposes
                                    // each csv or txt file in that folder as a table, which
                                    // GetSchema("Tables") then lists.
                                    var textConnectionString =
                                        string.Format("Driver={{Microsoft Text Driver (*.txt; *.csv)}}; DBQ={0}; Extensions=csv,txt;",
                                           subPath);
                                    using (var dataConnection = new OdbcConnection(textConnectionString))
                                    {
                                        dataConnection.Open();
                                        // Counts consecutive rows that hold no appointment. It is
                                        // declared once per uploaded file, and any appointment row
                                        // resets it.
                                        var numberNoAppointmentRow = 0;
                                        var tables = dataConnection.GetSchema("Tables");
                                        if (tables != null && tables.Rows.Count > 0)
                                        {
                                            for (var t = 0; t < tables.Rows.Count; t++)
                                            {
                                                var tableName = tables.Rows[t]["TABLE_NAME"].ToString();

                                                // CStr turns the date and time columns into text, so
                                                // GetDateTimeString can read them with GetString
                                                // whatever type the driver infers.
                                                var sqlCommand = "Select Betreff, CStr([Beginnt am]) as beginDate, CStr([Beginnt um]) as beginTime, CStr([Endet am]) as endDate, CStr([Endet um]) as endTime, Ort From [" +
                                                                 tableName + "]";

                                                // The reader below uses
                                                // CommandBehavior.CloseConnection, so disposing it
                                                // closes the connection. Any table after the first
                                                // needs the connection reopened here.
                                                if (dataConnection.State == ConnectionState.Closed) dataConnection.Open();
                                                var odbcCommand = new OdbcCommand(sqlCommand, dataConnection);
                                                using (var dataReader = odbcCommand.ExecuteReader(CommandBehavior.CloseConnection))
                                                {
                                                    if (dataReader == null) continue;

                                                    while (dataReader.Read())
                                                    {
                                                        // After eleven blank rows in a row (the counter
                                                        // exceeds 10), reading stops. This keeps long empty
                                                        // tails of a spreadsheet export from being scanned.
                                                        if (numberNoAppointmentRow > 10) break;
                                                        try {
                                                            var title = dataReader.GetString(dataReader.GetOrdinal("Betreff"));
                                                            var beginDate = GetDateTimeString(dataReader, "beginDate");
                                                            var beginTime = GetDateTimeString(dataReader, "beginTime");
                                                            var endDate = GetDateTimeString(dataReader, "endDate");
                                                            var endTime = GetDateTimeString(dataReader, "endTime");

                                                            // A row is skipped only when the title, begin date
                                                            // and end date are all blank. For example, a blank
                                                            // title with begin date "01.02.2024" counts as an
                                                            // appointment, and so does a row with only an end
                                                            // date.
                                                            if (!(string.IsNullOrWhiteSpace(title) &&
                                                                string.IsNullOrWhiteSpace(beginDate)) ||
                                                                !string.IsNullOrWhiteSpace(endDate))
                                                            {
                                                                // The row is counted before the import object is
                                                                // built. If construction or the duplicate check
                                                                // throws, the row still appears in the total but in
                                                                // neither the imported nor the existed count.
                                                                countDataRow++;
                                                                numberNoAppointmentRow = 0;
                                                                var calendarImport = new ImportCalendar(_contentPropertyService, beginDate, beginTime,
                                                                   endDate, endTime)
                                                                {
                                                                    LanguageId = languageId,
                                                                    ContentListId = contentListId,
                                                                    ContentTypeLibrayId = librayId,
                                                                    Title = title,
                                                                    MeetingPlaceId = meetingPlaceId,
                                                                    ClientId = clientId,
                                                                    ContactId = contactId,
                                                                    ObjWebId = objWebId,
                                                                    PropertyBasicId = propertyBasicId,
                                                                    IsPublish = isPublish
                                                                };

                                                                // The duplicate check matches on the parsed begin
                                                                // and end dates, the title, the meeting place and
                                                                // the language. ClientId is passed as 0 here rather
                                                                // than the posted client.
                                                                var checkExists = new CheckDuplicateContentPropertyCommand
                                                                {
                                                                    DateAppointmentFrom = calendarImport.BeginDate,
                                                                    DateAppointmentTo = calendarImport.EndDate,
                                                                    ContentName = calendarImport.Title,
                                                                    ClientId = 0,
                                                                    MeetingPlaceId = meetingPlaceId,
                                                                    LanguageId = calendarImport.LanguageId
                                                                };

                                                                // Any id above 0 means a matching content property
                                                                // already exists. The row is then counted as
                                                                // existing and not imported again. A false result
                                                                // from Import() adds to neither count.
                                                                var existedContentPropertyId = _contentPropertyService.CheckDuplicateContentProperty(checkExists);
                                                                if (existedContentPropertyId > 0)
                                                                {
                                                                    countExistsImports++;
                                                                }
                                                                else if (calendarImport.Import()) {
                                                                    countSuccessImports++;
                                                                }
                                                            }
                                                            else
                                                            {
                                                                numberNoAppointmentRow++;
                                                            }
                                                        }
                                                        catch (Exception ex) {
                                                            // Errors on a single row are only logged, and
                                                            // reading continues with the next row.
                                                            _logger.Debug(string.Format("ContentController IMPORT 1: {0}", ex.Message));
                                                        }
                                                    }
                                                }
                                            }
                                        }
                                    }
                                }
                                catch (Exception ex) {
                                    _logger.Debug(string.Format("ContentController IMPORT 2: {0}", ex.Message));
                                    // Rethrowing hands the error to the outer catch, so a broken
                                    // file stops the whole import. The finally block still removes
                                    // the temporary folder.
                                    throw;
                                }
                                finally {
                                    try {
                                        // Deletes the folder with temp.csv and schema.ini. A
                                        // failed delete is only logged, so it cannot hide the
                                        // result or the original error.
                                        if (Directory.Exists(subPath)) Directory.Delete(subPath, true);
                                    }
                                    catch (Exception ex) {
                                        _logger.Debug(string.Format("ContentController IMPORT 3: {0}", ex.Message));
                                    }
                                }
                            }
                        }

                        //Publish again in case delete same location only
                        if (isDeleteSameLocation && isPublish && deletedIds!=null && deletedIds.Count>0)
                        {
                            // Publishes each id returned by DeleteByMeetingPlace, once per id,
                            // with a new Obj and zero for the other arguments.
                            foreach (var id in deletedIds)
                            {
                                UtilCommon.PublishListObjData(new Obj(), 0, id, 0);
                            }
                        }
                        result.IsSuccess = true;
                        // The total count appears in both fractions. For example, 3 imported, 1
                        // existing and 5 appointment rows give "Imported: 3 / 5. Existed: 1 / 5".
                        result.Message =
                            string.Format("Imported: {0} / {2}. Existed: {1} / {2}", countSuccessImports,
                              countExistsImports, countDataRow);
                    }
                }
            }
            catch (Exception ex)
            {
                result.IsSuccess = false;
                result.Message = "An error occurred while importing data.";
                _logger.Debug(string.Format("ContentController IMPORT 4: {0}", ex.Message));
            }
            return Json(result, JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// Returns an empty string when the column is missing or holds a database null, because
        /// GetString throws on DBNull and the exception is swallowed here.
        /// </summary>
        private string GetDateTimeString(OdbcDataReader reader, string columnName) {
            var value = "";
            try {
                value = reader.GetString(reader.GetOrdinal(columnName));
            }
            catch {
                
            }
            return value;
        }

        /// <summary>
        /// A missing key or non-numeric text yields 0. Import treats 0 as "not chosen" for the
        /// content list, the library and the meeting place.
        /// </summary>
        private int GetFormInt(string formKey) {
            var value = 0;
            int.TryParse(HttpContext.Request.Form[formKey], out value);
            return value;
        }

        /// <summary>
        /// bool.TryParse accepts only "true" or "false" in any letter case. Values such as "on" or
        /// "1", or a missing key, yield false.
        /// </summary>
        private bool GetFormBool(string formKey) {
            var value = false;
            bool.TryParse(HttpContext.Request.Form[formKey], out value);
            return value;
        }
        #endregion

        #region "Widget..."

        [HttpPost]
        public JsonResult LoadContentLibraries(int contentId, int languageId, int objWebId) {
            var importContentLibraryDto = new ImportContentLibraryDto();
            var pageObj = new Obj(contentId);
            pageObj.LanguageCode = languageId;
            var pageTypeLibId = 0;
            // The library is loaded first and its language set afterwards, before its objects are
            // read as the page-type list of id and caption pairs.
            if (int.TryParse(pageObj.Properties["PageLibraryID"].Value, out pageTypeLibId)) {
                var libraryPageType = new Rubric();
                libraryPageType.Load(pageTypeLibId);
                libraryPageType.LanguageCode = languageId;
                importContentLibraryDto.PageTypes.AddRange(
                    libraryPageType.Objects.Cast<Obj>()
                        .Select(lib => new KeyValueDto { Key = lib.Id.ToString(), Value = lib.Caption }));


                // Meeting places are requested for all clients (ClientId 0), filtered by language,
                // current contact, web object and active flag. Each one becomes an id and value
                // pair.
                var getInputCommand = new GetBaseContentPropertyCommand
                {
                    ClientId = 0,
                    LanguageId = languageId,
                    ContactId = Identity.ContactId,
                    ObjWebId = objWebId,
                    IsActive = true
                };

                var listPlaces = _baseContentPropertyService.GetContentMeetingPlaces(getInputCommand);
                importContentLibraryDto.MeetingPlaces.AddRange(
                    listPlaces.Select(
                        place => new KeyValueDto { Key = place.Id.ToString(), Value = place.ContentValue }));
            }

            return Json(importContentLibraryDto, JsonRequestBehavior.AllowGet);
        }



        [HttpPost]
        public JsonResult InsertBaseContent(InsertBaseContentCommand command) {
            var result = new ResultDto();
            try {
                command.ContactId = SecurityHelper.GetContactId(command.ClientId);
                var id = _contentPropertyService.InsertBaseContent(command);
                if (id != 0)
                {
                    // Object-id and transfer-unit fields are dossier content, and every other
                    // field key is basic content. CombindContentIds merges the new id with that
                    // type into the single value sent back to the client.
                    var type =
                        (command.FieldKey == FieldKey.BaseContentObjId || command.FieldKey == FieldKey.BaseContentTransferUnitId
                            ? PropertyContentType.Dossier
                            : PropertyContentType.Basic);
                    result.SingleValue = _baseContentPropertyService.CombindContentIds(id, type);
                    result.IsSuccess = true;
                }
                else {
                    result.Message = "Saving data failure or You do not have sufficient permission to save data.";
                }
            }
            catch (Exception ex) {
                result.Message = "An error occurred while saving data.";
                _logger.Error(string.Format("ContentController.cs.[InsertBaseContent]: {0}", ex.Message));
            }

            return Json(result, JsonRequestBehavior.AllowGet);
        }
        #endregion

        #region "Save Content Properties..."

        [HttpPost]
        public JsonResult SaveProperties(SaveObjContentPropertiesCommand command)
        {
            var result = new ResultDto();

            try
            {
                command.ContactId = SecurityHelper.GetContactId(command.ClientId);

                _contentPropertyService.SaveProperties(command);

                if (!SettingHelper.IsIntranetEnvironmentRunning(0))
                {
                    // The -1 fallback is never used, since the call runs only when ObjId has a
                    // value.
                    if (command.ObjId.HasValue)
                        _contentPropertyService.SaveObjUserAccess(command.ObjId ?? -1, 0, command.ContactId);

                    // For anything other than a File object with a positive ObjId,
                    // MakePublishListDocument returns null, and that value is passed to
                    // SavePublishDocument as it is.
                    var publishListDocument = MakePublishListDocument(command);
                    _contentPropertyService.SavePublishDocument(publishListDocument);

                    // Without an ObjId, page id 0 is passed.
                    SetModifiedRelationStatus(command.ObjId ?? 0);

                    // Only pages with an ObjId get their content title copied from the
                    // CoFi_ContentName field, when that field is present. The planned-date step
                    // runs for every such page.
                    if (command.ClassId == (int)CUClass.Page && command.ObjId.HasValue)
                    {
                        var deField = command.Fields.FirstOrDefault(f => f.FieldKey == FieldKey.CoFi_ContentName);
                        if (deField != null) Renmenex.ContentUpdate.ContentPropertiesUtility.SaveCuContentTitle(command.ClientId, command.ObjId.Value, command.LanguageId, deField.StringValue);
                        ContentPropertiesUtility.SetPlannedDateWhenContentPropertyExpired(command.ObjId.Value);
                    }
                }
                else
                {
                    // In intranet mode, none of the steps above run. The command is written to a
                    // JSON file instead, and errors there are only logged, so the action still
                    // reports success.
                    MakeCommandAsJson(command);
                }

                result.IsSuccess = true;
            }
            catch (Exception ex)
            {
                result.Message = "Saving data failure or You do not have sufficient permission to save data.";
                _logger.Error(string.Format("ContentController.cs.[SaveProperties]: {0}", ex.Message));
            }
            return Json(result, JsonRequestBehavior.AllowGet);
        }
        #endregion

        /// <summary>
        /// Builds the publish-list entry for a saved File object. Other classes, or an ObjId that
        /// is missing or not positive, give null. If reading the document throws, the error is
        /// logged and whatever was filled in so far is returned, which may be a partly populated
        /// object.
        /// </summary>
        public static PublishListDocumentDto MakePublishListDocument(SaveObjContentPropertiesCommand command)
        {
            PublishListDocumentDto publishListDocument = null;
            try
            {
                // A missing ObjId becomes 0, which fails the check below and leaves the result
                // null.
                var documentObjId = command.ObjId.HasValue ? command.ObjId.Value : 0;

                if (documentObjId > 0 && command.ClassId == (int)CUClass.File)
                {
                    publishListDocument = new PublishListDocumentDto
                    {
                        ClientId = command.ClientId,
                        ObjIdDocument = documentObjId,
                        LanguageId = command.LanguageId,
                        Version = 1,
                        UserId = SecurityHelper.GetContactId(command.ClientId)
                    };

                    // Unlike SaveProperties, this check uses the command's client id. The file
                    // details below are read only when that client is not in intranet mode.
                    if (!SettingHelper.IsIntranetEnvironmentRunning(command.ClientId))
                    {
                        publishListDocument.UploadOrigin = UploadOrigin.Link;
                        var docObj = new Obj(documentObjId);
                        docObj.LanguageCode = command.LanguageId;
                        publishListDocument.FileType = docObj.Properties["FileType"].Value;
                        // Date and size come from the document's text properties. The date is
                        // parsed with the command's language, and the size falls back to 0 when it
                        // is not a number.
                        publishListDocument.FileDate = Domain.Utility.ParseDate(docObj.Properties["Date"].Value, publishListDocument.LanguageId);
                        publishListDocument.FileSize = Domain.Utility.ParseInt32(docObj.Properties["Size"].Value, 0);
                        publishListDocument.FileName = docObj.Properties["Filename"].Value;
                        publishListDocument.FilePath = docObj.PathInfo.Path;
                        publishListDocument.Legend = docObj.Properties["Legend"].Value;
                        publishListDocument.UsePdfBrowser = UtilCommon.IsTrue(docObj.Properties["UsePDFBrowser"].Value);
                        // The list id is the document's direct parent of class VLHDossiers.
                        publishListDocument.ObjIdList = ContentUpdate.Utility.GetDirectParentId(documentObjId, CUClass.VLHDossiers);
                    }
                }
            }
            catch (Exception ex)
            {
                _logger.Error(string.Format("ContentController.cs.[MakePublishListDocument]: {0}", ex.Message));
            }
            return publishListDocument;
        }

        #region "CopyProperties..."

        /// <summary>
        /// The contactId argument is always replaced by the contact resolved from clientId. The
        /// response always carries IsSuccess true, and exceptions from the first
        /// CopyPropertiesForFrontend call are not caught here.
        /// </summary>
        public JsonResult CopyFrontendProperties(int sourceId, int destinationId, int parentId,
            int destinationClassId=(int)CUClass.Page, int clientId = 0, int contactId=0, string title=null)
        {
            var result = new ResultDto {IsSuccess = true};
            contactId = SecurityHelper.GetContactId(clientId);
            // Two negative ids take the draft-only path, which works purely on XML property files
            // and never calls the copy service. File names join the two ids with no separator. For
            // example, parentId 12, sourceId -3 and destinationId -7 copy "12-3.xml" to
            // "-3-7.xml".
            if (sourceId < 0 && destinationId < 0)
            {
                var sourcePath = Server.MapPath(string.Format("~/xml/{0}{1}.xml", parentId, sourceId));
                var destinationPath = Server.MapPath(string.Format("~/xml/{0}{1}.xml", sourceId, destinationId));
                //Copy draft property file from original to target just in order it loadable
                if (System.IO.File.Exists(sourcePath) && !System.IO.File.Exists(destinationPath)) System.IO.File.Copy(sourcePath,destinationPath);
                // For File objects, the copied draft is loaded again, pointed at the destination
                // id, and given a document content type if needed.
                if (destinationClassId == (int)CUClass.File)
                {
                    var fullProperty = _xmlService.LoadProperty(destinationId, false, sourceId);

                    _logger.Debug("file {0}-{1}",sourceId,destinationId);
                    fullProperty.Properties[0].fk_UNDA_Data_Obj_id = destinationId;

                    var documentContentTypeId = SettingHelper.ContentTypeDocumentId(clientId);
                    // The link is added only when the first property row has no visible link to
                    // the client's document content type, so repeated calls do not add it twice.
                    if (!fullProperty.Types.Exists(d => d.fk_UNDA_Data_ObjContent_Properties_id == fullProperty.Properties[0].UNDA_Data_ObjContent_Properties_id && d.fk_UNDA_Base_ContentType_id == documentContentTypeId && d.Hide == false))
                    {
                        fullProperty.Types.Add(new DataObjContentType
                        {
                            fk_UNDA_Data_ObjContent_Properties_id = fullProperty.Properties[0].UNDA_Data_ObjContent_Properties_id,
                            fk_CORE_Base_Client_id = clientId,
                            fk_UNDA_Base_ContentType_id = documentContentTypeId,
                            UserID_Created = contactId,
                            Date_Created = DateTime.Now,
                            IsLock = true,
                        });
                        _logger.Debug("Copy documentContentTypeId ok");
                    }


                    _xmlService.SavePropertyToXml(fullProperty, false, sourceId);
                }

                return Json(result, JsonRequestBehavior.AllowGet);
            }

            // The database copy runs only when no XML property file exists for this source and
            // destination pair.
            if (!_xmlService.ExistPropertyXmlFile(string.Format("{0}{1}", sourceId, destinationId), null))
            {
                var command = new Domain.Dto.CopyContentPropertyCommand
                {
                    ClientId = clientId,
                    ContactId = contactId,
                    SourceObjId = sourceId,
                    DestinationObjId = destinationId,
                    DestinationClassId = destinationClassId,
                    SourceDefinitionValue = 0,
                    DestinationDefinitionValue = 0,
                    DestinationParentId = parentId,
                    SetType = true,
                    SetOrigin = true,
                    SetProjects = true,
                    SetDossiers = true,
                    SetThemes = true,
                    SetAccess = true,
                    SetCurrentContactAsAuthor = true,
                    SetCurrentContactAsOwner = true
                };



                if (!string.IsNullOrWhiteSpace(title))
                    command.DefaultContentName = title;
                // Copies twice. The first pass uses SourceDefinitionValue 0. The second uses 1
                // with IsLock set, and its failure is only logged, so the first pass's result
                // stands.
                _contentPropertyService.CopyPropertiesForFrontend(command);
                command.SourceDefinitionValue = 1;
                command.IsLock = true;

                try {
                    _contentPropertyService.CopyPropertiesForFrontend(command);
                }
                catch (Exception ex) {
                    _logger.Debug("Copy frontend prop problem: {0}", ex.Message);
                }
            }
            return Json(result, JsonRequestBehavior.AllowGet);
        }
        #endregion

        #region "Private Methods..."
        /// <summary>
        /// Static and shared by all instances; the static MakePublishListDocument also logs through
        /// it.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();
        #endregion

        #region "Handle if Enviroment is Intranet Mode"

        /// <summary>
        /// The file name is the XML property file name for the object and its parent page, plus
        /// "-definition" for selection definitions. For example, a name "abc" becomes
        /// "abc-definition.json" in ~/Xml/Command.
        /// </summary>
        private void MakeCommandAsJson(SaveObjContentPropertiesCommand command)
        {
            try
            {
                var objId = command.ObjId.HasValue ? command.ObjId.Value : 0;
                var xmlFilename = _xmlService.GetXmlPropertyFileName(objId, command.ParentPageId);
                xmlFilename = string.Format("{0}{1}", xmlFilename, command.IsSelectionDefinition ? "-definition" : "");

                var commandPath = HttpContext.Server.MapPath("~/Xml/Command");
                // The command folder is created on first use. WriteAllText replaces any earlier
                // file of the same name, so only the latest command per object is kept.
                if (!Directory.Exists(commandPath)) Directory.CreateDirectory(commandPath);

                var filePath = Path.Combine(commandPath, string.Format("{0}.json", xmlFilename));
                var jsonCommand = JsonConvert.SerializeObject(command);
                System.IO.File.WriteAllText(filePath, jsonCommand);
            }
            catch (Exception ex)
            {
                _logger.Error(string.Format("ContentController.cs.[MakeCommandAsJson]: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Does nothing in intranet mode or when the id does not load as a page. Otherwise every
        /// parent relation is marked as waiting for first publish.
        /// </summary>
        private void SetModifiedRelationStatus(int pageId)
        {
            if (!SettingHelper.IsIntranetEnvironmentRunning(0))
            {
                var page = new Page(pageId);
                if (page.ClassId == (int)CUClass.Page)
                {
                    foreach (Relation pr in page.ParentRelations)
                    {
                        pr.Status = RelationStatus.WaitingForFirstPublish;
                    }

                    foreach (Relation cr in page.ChildRelations)
                    {
                        // Only the first child page named "generateOnlyContent", compared ignoring
                        // case under the current culture, is marked. The loop stops there.
                        if (cr.ChildObj.ClassId == (int)CUClass.Page && cr.ChildObj.ObjName.Equals("generateOnlyContent", StringComparison.CurrentCultureIgnoreCase))
                        {
                            cr.Status = RelationStatus.WaitingForFirstPublish;
                            break;
                        }
                    }
                }
            }
        }

        #endregion
    }
}
