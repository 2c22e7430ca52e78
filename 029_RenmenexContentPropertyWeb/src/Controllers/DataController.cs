/*
 * Exposes MVC endpoints that move content data between this back end and other sites. They publish
 * list, object and document data as JSON, export code, base and contact records behind a host
 * check, sync base data and AD groups and users, import user access and tracking data, and clone a
 * template page into a new content page. Most actions hand storage work to the injected data
 * service and content property service and reply with JSON carrying an IsSuccess flag. Several
 * actions also write their JSON output under ~/DataTransfer/Backend. PublishFullProp calls the
 * POST Sync action in-process when the content property service allows it, so a full publish can
 * also trigger an intranet notify.
 */
using Autofac;
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading.Tasks;
using System.Web;
using System.Web.Mvc;
using System.IO;
using Newtonsoft.Json;
using NLog;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Data;
using Renmenex.ContentProperty.Domain.Setting;
using Renmenex.ContentProperty.Render;
using Renmenex.ContentProperty.Render.Domain;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentProperty.Services.Dto;
using Renmenex.ContentProperty.Web.Dto;
using Renmenex.ContentUpdate;
using Renmenex.Utility;
using Renmenex.ContentProperty.Web.Lib;

namespace Renmenex.ContentProperty.Web.Controllers
{
    public class DataController : Controller
    {
        /// <summary>
        /// One NLog logger shared by every controller instance.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();

        private IDataService _data;
        private readonly IContentPropertyService _contentPropertyService;

        public DataController(IDataService dataService, IContentPropertyService contentPropertyService)
        {
            _data = dataService;
            _contentPropertyService = contentPropertyService;
        }
        /// <summary>
        /// Casts statusId straight to CommandStatus, so any integer passes, including values with
        /// no named member. The only return reports success, so service failures surface as
        /// exceptions rather than as IsSuccess false.
        /// </summary>
        public JsonResult PublishResult(int dataId, int statusId)
        {
            _data.PublishStatus(dataId, (CommandStatus)statusId);
            return Json(new { IsSuccess = true }, JsonRequestBehavior.AllowGet);
        }
        /// <summary>
        /// On success returns the published page data serialized by Newtonsoft, with each page's
        /// Title filled in. On any exception it logs the message and returns IsSuccess false with
        /// that message instead.
        /// </summary>
        public ActionResult PublishList(int ListId, int DetailId)
        {
            var message = "";
            try
            {
                PageAccessDto result = _data.PublishListData(ListId, DetailId);
                // The render service is built for each request from the DSN app setting.
                var service = new Renmenex.ContentProperty.Render.Service(System.Configuration.ConfigurationManager.AppSettings["DSN"]);
                foreach (var page in result.Pages)
                {
                    var title = "";
                    // ClientId 0, ContactId 1 and ObjParentId 0 are fixed, so only the page object
                    // id and language vary per page.
                    var contentObjValue = service.GetContentProperties(new Render.Domain.GetContentObjValueCommand
                    {
                        ObjId = page.fk_UNDA_Data_Obj_id_Page,
                        ClientId = 0,
                        ContactId = 1,
                        LanguageId = page.fk_CORE_Code_Language_id,
                        ObjParentId = 0
                    });

                    // A page with no content properties gets an empty title rather than keeping
                    // whatever Title it had.
                    if (contentObjValue != null)
                        title = contentObjValue.ContentName;

                    page.Title = title;
                }
                return Content(JsonConvert.SerializeObject(result));
            }
            catch (Exception ex)
            {
                _logger.Error(string.Format("PublishList error {0}", ex.Message));
                message = ex.Message;
            }
            return Json(new { IsSuccess = false, Message = message }, JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// There is no try/catch here, so exceptions from the service, the sync or the file writes
        /// propagate to the caller.
        /// </summary>
        public ActionResult PublishFullProp(int objId)
        {
            ObjFullPropertyDto dto = _data.PublishObjFullData(objId);
            if (_contentPropertyService.CheckAllowSync())
            {
                // Passes the current time as text and Sync parses it back with the same culture.
                // Sync's JsonResult is discarded, so a reply of IsSuccess false from the notify
                // does not stop the publish.
                Sync(DateTime.Now.ToString(), "both");
            }

            var json = JsonConvert.SerializeObject(dto);

            // Creates one folder per minute and object, named yyyyMMdd_HHmm_obj-42 for objId 42.
            // Two publishes of the same object in the same minute overwrite the same 42.json.
            var folderName = Server.MapPath(string.Format("~/DataTransfer/Backend/{0:yyyyMMdd_HHmm}_obj-{1}/", DateTime.Now, objId));
            if (!System.IO.Directory.Exists(folderName))
            {
                System.IO.Directory.CreateDirectory(folderName);
            }
            System.IO.File.WriteAllText(string.Format("{0}{1}.json", folderName, objId), json);

            return Content(json);
        }

        /// <summary>
        /// The service takes clientId before objId, the reverse of this action's parameter order.
        /// </summary>
        public ActionResult PublishDocumentList(int objId, int clientId)
        {
            List<DataPublishListDocument> result = _data.PublishDocumentList(clientId, objId);
            return Content(JsonConvert.SerializeObject(result));
        }
        /// <summary>
        /// The result starts as a success and only an exception flips it, so the reply and the
        /// saved file are produced either way.
        /// </summary>
        public ActionResult GetPublishDocumentToSync(GetPublishDocumentToSyncCommand command)
        {
            GetPublishDocumentToSyncResult result = new GetPublishDocumentToSyncResult()
            {
                IsSuccess = true,
                Message = ""
            };
            try
            {
                List<int> objIdDocuments = new List<int>();
                // Splits on commas and keeps only ids that parse and are above zero. For example
                // "5, 0,abc,12" yields 5 and 12, because TryParse accepts the leading space. A
                // null ObjIdDocuments throws inside the try and becomes IsSuccess false.
                command.ObjIdDocuments.Split(',').ToList().ForEach(item =>
                {
                    int intItem = 0;
                    if (Int32.TryParse(item, out intItem) && intItem > 0)
                        objIdDocuments.Add(intItem);
                });
                result.PublishListDocumentDtos = _contentPropertyService.GetPublishDocumentToSync(command.ClientId, objIdDocuments);
            }
            catch (Exception ex)
            {
                result.IsSuccess = false;
                result.Message = ex.Message;
                _logger.Error("GetPublishDocumentToSync: {0}", ex.Message);
            }

            // Uses one folder per day and one file per second, named HHmmss.json. Two calls within
            // the same second overwrite each other.
            var folderName = Server.MapPath(string.Format("~/DataTransfer/Backend/{0:yyyyMMdd}_File/", DateTime.Now));
            if (!System.IO.Directory.Exists(folderName))
            {
                System.IO.Directory.CreateDirectory(folderName);
            }
            System.IO.File.WriteAllText(string.Format("{0}{1:HHmmss}.json", folderName, DateTime.Now), JsonConvert.SerializeObject(result));

            return Content(JsonConvert.SerializeObject(result));
        }

        /// <summary>
        /// Renders the PreviewDocument partial for one page of documents from the list, with
        /// ClientId fixed at 0. When there are no items the body is empty and no view is rendered.
        /// </summary>
        [HttpGet]
        public ActionResult PreviewDocument(int languageId, int listId, int index, int size, string sortBy)
        {
            var sb = new StringBuilder();
            var command = new GetPublishDocumentByCriteriaCommand()
            {
                ClientId = 0,
                PageIndex = index,
                PageSize = size,
                SortBy = sortBy,
                LanguageId = languageId,
                ObjIdList = listId
            };
            var result = _contentPropertyService.GetByCriteria(command);
            if (result.Items != null && result.Items.Any())
            {
                sb.AppendLine(MvcHelper.RenderPartialViewToString(this, "PreviewDocument", result));
            }
            return Content(sb.ToString());
        }

        #region Data transer for site
        /// <summary>
        /// The hash is decrypted with the HashKey setting and must deserialize into an
        /// ExportSecureDto whose Host equals the request host, ignoring case. Otherwise the action
        /// returns 403 before any data is read.
        /// </summary>
        public ActionResult Export(string dataType, string hash)
        {
            var key = ConfigurationManager.AppSettings["HashKey"];
            var decodeStr = CUSecurity.__Decrypt(hash, key);
            _logger.Debug("type: {1}, hash: {0}", hash, dataType);
            ExportSecureDto secure = null;
            // Malformed JSON leaves secure null and falls through to the 403. Exceptions from the
            // decrypt call above are not caught here.
            try { secure = JsonConvert.DeserializeObject<ExportSecureDto>(decodeStr); } catch (JsonException) { }
            if (secure == null || !Request.Url.Host.Equals(secure.Host, StringComparison.OrdinalIgnoreCase))
                return new HttpStatusCodeResult(HttpStatusCode.Forbidden);

            // An unrecognised dataType leaves this list empty, so the reply is an empty JSON array
            // rather than an error.
            var commands = new List<SyncDto>();

            if (dataType.Equals("code", StringComparison.CurrentCultureIgnoreCase))
            {
                commands = _data.ExportCode();
            }
            else if (dataType.Equals("base", StringComparison.CurrentCultureIgnoreCase))
            {
                commands = _data.ExportBase();
            }
            else if (dataType.Equals("contact", StringComparison.CurrentCultureIgnoreCase))
            {
                commands = _data.ExportContact();
            }
            return Content(JsonConvert.SerializeObject(commands));
        }
        #endregion

        #region Sync data
        /// <summary>
        /// Shows the sync form. The POST overload below does the work.
        /// </summary>
        [HttpGet]
        public ActionResult Sync()
        {
            return View();
        }
        /// <summary>
        /// Writes a sync log row, runs the base code sync, then posts an update command to the
        /// intranet's ExternalCommand/Notify endpoint carrying the data id that the sync returned.
        /// </summary>
        [HttpPost]
        public ActionResult Sync(string syncDate, string dataType)
        {
            // An empty date fails before anything is logged or synced.
            if (string.IsNullOrEmpty(syncDate))
                return Json(new { IsSuccess = false });

            // add sync log
            _contentPropertyService.InsertLogSyncBase(Identity.ContactId);

            // sync data
            var convertedSyncDate = DateTime.Parse(syncDate);
            // syncDate is parsed just above this call and only echoed back in the reply. A date
            // that DateTime.Parse cannot read throws after the log row is written but before any
            // data is synced.
            var dataId = _data.SyncBaseCode();
            
            // The intranet root URL comes from a stored setting, not from the web config.
            var intranetUrl = _data.GetCUSetting("Intranet_WS_Root");
            var urlRequest = string.Format("{0}/ExternalCommand/Notify", intranetUrl);
            var webClient = new WebClient();
            
            // Builds Params as JSON text by hand. Only "contact" is passed through and every other
            // dataType, including null, becomes "both". For example dataId 7 with "contact" gives
            // {"DataId":7,"DataType":"contact"}.
            string postParams = "";
            if (dataType == "contact")
                postParams = string.Format("{{\"DataId\":{0},\"DataType\":\"{1}\"}}", dataId, dataType);
            else
                postParams = string.Format("{{\"DataId\":{0},\"DataType\":\"both\"}}", dataId);
            var reqparm = new System.Collections.Specialized.NameValueCollection
            {
                { "CommandName", "update" },
                { "Params", postParams }
            };

            try
            {
                // The response body is not read, so any reply that does not throw counts as
                // success. The echoed date uses the dd.MM.yyyy HH:mm:ss format.
                byte[] responseBytes = webClient.UploadValues(urlRequest, "POST", reqparm);
                return Json(new { IsSuccess = true, SyncDate = convertedSyncDate.ToString("dd.MM.yyyy HH:mm:ss") });
            }
            catch (Exception ex)
            {                
                return Json(new { IsSuccess = false, Message = ex.Message });
            }
        }
	    #endregion

        #region Sync AD
        /// <summary>
        /// Pulls the AD domain, groups and users from the intranet Ldap endpoint and saves them. It
        /// then deletes the groups and users stored for that domain that did not appear in the
        /// feed.
        /// </summary>
        public ActionResult SyncAd()
        {
            var intranetUrl = _data.GetCUSetting("Intranet_WS_Root");
            var urlRequest = string.Format("{0}/ExternalCommand/Ldap", intranetUrl);
            try
            {
                var webClient = new WebClient();
                _logger.Info("Sync AD data");

                var reqparm = new NameValueCollection
                {
                    { "CommandName", "get AD data" }
                };
                byte[] responseBytes = webClient.UploadValues(urlRequest, "POST", reqparm);
                var responseString = Encoding.UTF8.GetString(responseBytes);
                _logger.Debug("response string: {0}", responseString);

                // Dates in the feed are read in the Microsoft JSON date format and converted to
                // local time.
                var jsonSettings = new JsonSerializerSettings
                {
                    DateFormatHandling = DateFormatHandling.MicrosoftDateFormat,
                    DateTimeZoneHandling = DateTimeZoneHandling.Local
                };
                var adData = JsonConvert.DeserializeObject<AdSyncDto>(responseString, jsonSettings);
                _logger.Info("Groups: {0} - Users: {1}", adData.Groups.Count, adData.Users.Count);

                // Saves or looks up the domain by name. Its id scopes every later group and user
                // call.
                var dmId = _data.SaveGetAdDomain(0, 0, 1, adData.DomainName);
                // dbGroup starts with every stored group of the domain. Each group saved from the
                // feed is removed by its returned id, so what remains is the set to delete.
                var dbGroup = _data.ListGroups(0, dmId);
                if (adData.Groups != null && adData.Groups.Count > 0)
                {
                    foreach (var item in adData.Groups)
                    {
                        try
                        {
                            var gId = _data.SaveAdGroup(item, dmId, 0, 1);
                            if (dbGroup.ContainsKey(gId))
                            {
                                dbGroup.Remove(gId);
                            }
                        }
                        catch (Exception agex)
                        {
                            _logger.Info("Save group error");
                            _logger.Debug(agex.Message);
                            // If any group save fails, the leftover set is cleared so no groups
                            // are deleted on this run. Groups saved afterwards then find nothing
                            // left to remove.
                            dbGroup.Clear();
                        }
                    }
                    // Relations are saved only after the first pass has saved every group in the
                    // feed.
                    foreach (var item in adData.Groups)
                    {
                        _data.SaveAdGroupRelation(item, dmId, 0, 1);
                    }

                }

                // Uses the same leftover-set scheme as groups: stored users minus those saved from
                // the feed.
                var dbUser = _data.ListUsers(0, dmId);
                if (adData.Users != null && adData.Users.Count > 0)
                {
                    foreach (var item in adData.Users)
                    {
                        try
                        {
                            _logger.Info("save user: {0}", item.name);
                            var uId = _data.SaveAdUser(item, dmId, 0, 1);
                            if (dbUser.ContainsKey(uId))
                            {
                                dbUser.Remove(uId);
                            }
                        }
                        catch (Exception auex)
                        {
                            _logger.Info("Save user error");
                            _logger.Debug(auex.Message);
                            // A failed user save clears the set, so no users are deleted on this
                            // run.
                            dbUser.Clear();
                        }
                    }
                }

                // The first call passes only the leftover group ids and the second only the
                // leftover user ids, each with an empty list in the other slot.
                _data.AdGroupUserDelete(0, dmId, 1, new List<int>(), dbGroup.Keys.ToList());
                _data.AdGroupUserDelete(0, dmId, 1, dbUser.Keys.ToList(), new List<int>());

                return Json(new { IsSuccess = true });
            }
            catch (Exception ex)
            {
                return Json(new { IsSuccess = false, Message = ex.Message });
            }
        }
        #endregion

        #region Data transfer for ObjUserAccess
        /// <summary>
        /// objIds is passed to the service as raw text, with no parsing here.
        /// </summary>
        public ActionResult GetUserAccess(int clientId, string objIds)
        {
            var message = "";
            try
            {
                List<DataObjUserAccess> result = _data.GetUserAccesses(clientId, objIds);
                DataObjUserAccessDto DataObjUserAccessDto = new DataObjUserAccessDto()
                {
                    ObjUserAccess = result
                };
                return Content(JsonConvert.SerializeObject(DataObjUserAccessDto));
            }
            catch (Exception ex)
            {
                _logger.Error(string.Format("GetUserAccess error {0}", ex.Message));
                message = ex.Message;
            }
            return Json(new { IsSuccess = false, Message = message }, JsonRequestBehavior.AllowGet);
        }

        /// <summary>
        /// Request.Unvalidated skips ASP.NET request validation for the data field, so JSON
        /// containing markup-like characters is not rejected.
        /// </summary>
        public ActionResult ImportObjUserAccess()
        {
            try
            {
                var jsonData = Request.Unvalidated.Form["data"];
                if (!string.IsNullOrEmpty(jsonData))
                {
                    var jsonSettings = new JsonSerializerSettings
                    {
                        DateFormatHandling = DateFormatHandling.MicrosoftDateFormat,
                        DateTimeZoneHandling = DateTimeZoneHandling.Local
                    };
                    var objUserAccess = JsonConvert.DeserializeObject<DataObjUserAccessDto>(jsonData, jsonSettings);

                    var isSuccess = _data.ImportObjUserAccessData(objUserAccess);

                    return Json(new { IsSuccess = isSuccess, Message = "" }, JsonRequestBehavior.AllowGet);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(string.Format("ImportObjUserAccess Error {0}", ex.Message));
            }
            // Reached both on empty data and after an exception, so a failure is also logged and
            // reported as "Empty data".
            _logger.Error("ImportObjUserAccess Empty data");
            return Json(new { IsSuccess = false, Message = "Empty data" }, JsonRequestBehavior.AllowGet);
        }
        #endregion

        #region Set session key for Video of Renmenex
        /// <summary>
        /// Stores the contact id in the session only when the intranet environment check passes.
        /// The ContactId in the reply comes from SecurityHelper.GetContactId, not from the
        /// argument.
        /// </summary>
        public ActionResult SetContactSession(int contactId)
        {
            var keyName = "KEY-CONTACT-ID";
            if (SettingHelper.IsIntranetEnvironmentRunning())
            {
                System.Web.HttpContext.Current.Session[keyName] = contactId;
            }
            return Json(new { IsSuccess = true, ContactId = SecurityHelper.GetContactId() }, JsonRequestBehavior.AllowGet);
        }
        #endregion

        #region Import TrackingData
        /// <summary>
        /// Follows the same pattern as ImportObjUserAccess: an unvalidated form field, Microsoft
        /// date format, local time, and "Empty data" for both empty input and errors.
        /// </summary>
        public ActionResult ImportTracking()
        {
            try
            {
                var jsonData = Request.Unvalidated.Form["data"];
                if (!string.IsNullOrEmpty(jsonData))
                {
                    var jsonSettings = new JsonSerializerSettings
                    {
                        DateFormatHandling = DateFormatHandling.MicrosoftDateFormat,
                        DateTimeZoneHandling = DateTimeZoneHandling.Local
                    };
                    var trackData = JsonConvert.DeserializeObject<TrackingDataDto>(jsonData, jsonSettings);

                    var isSuccess = _data.ImportTrackData(trackData);

                    return Json(new { IsSuccess = isSuccess, Message = "" }, JsonRequestBehavior.AllowGet);
                }
            }
            catch (Exception ex)
            {
                _logger.Error(string.Format("ImportTracking Error {0}", ex.Message));
            }
            _logger.Error("ImportTracking Empty data");
            return Json(new { IsSuccess = false, Message = "Empty data" }, JsonRequestBehavior.AllowGet);
        }
        #endregion

        /// <summary>
        /// Copies the template page under the parent list, then names it, sets captions and the
        /// filename, fills [id] placeholders, starts the create workflow, stores default content
        /// properties and the title, and publishes. It is marked async but awaits nothing.
        /// </summary>
        public async Task<ActionResult> CreateContentPage(CreateContentPageCommand command)
        {
            try
            {
                var cuNewTempObj = new Obj(command.TemplatePageId);
                var cuNewObj = new ObjAdmin(cuNewTempObj).Copy(command.ParentContentListId, true);
                // The name is the copied object's name plus its new id, for example Page and 15
                // give Page15. It then goes through ReplaceCharacter and
                // ReplaceMultiCharactersToOne with '-'.
                var objName = $"{cuNewObj.ObjName}{cuNewObj.Id}";
                objName = UtilCommon.ReplaceMultiCharactersToOne(Renmenex.ContentUpdate.Utility.ReplaceCharacter(objName), '-');
                cuNewObj.ObjName = objName;
                // A blank Title falls back to the generated object name.
                var caption = !string.IsNullOrWhiteSpace(command.Title) ? command.Title : objName;

                var langType = cuNewObj.Properties["Caption"].LangType;
                var defaultLanguage = UtilCommon.GetDefaultLanguage();

                //set caption
                //0-null, 1-language dependent, 2-one for all language
                if (langType == 0 || langType == 2)
                {
                    // For language types 0 and 2 the caption is set once, under the default
                    // language.
                    cuNewObj.LanguageCode = defaultLanguage;
                    cuNewObj.Caption = caption;

                    Renmenex.ContentUpdate.Utility.DeletePageCaptions(cuNewObj.Id, defaultLanguage);
                }
                else
                {
                    // For language-dependent captions the same caption is assigned under each of
                    // the page's languages.
                    foreach (Language pagelang in cuNewObj.Languages)
                    {
                        cuNewObj.LanguageCode = pagelang.Id;
                        cuNewObj.Caption = caption;
                    }
                }

                // page name url rule
                var fileName = cuNewObj.Properties["Filename"].Value.ToLower();
                // The pattern was lowercased above, so placeholders match only in lowercase.
                // Without [name] the caption is prefixed. For example "[ID].html" with caption
                // "News" and id 15 becomes "News[id].html" and then "News15.html".
                if(fileName.IndexOf("[name]", StringComparison.InvariantCultureIgnoreCase) < 0) // no value [NAME]
                {
                    // must add [NAME] to the first of name
                    fileName = caption + fileName;
                }
                fileName = fileName.Replace("[id]", cuNewObj.Id.ToString());
                fileName = fileName.Replace("[name]", caption.Trim());
                
                // auto get parent name when create page
                if (cuNewObj.ParentPages.Count != 0)
                {
                    // The parent name comes from the element at index 1 of ParentPages.
                    fileName = fileName.Replace("[parentname]", ((Obj)cuNewObj.ParentPages[1]).ObjName);
                }
                else
                {
                    // Removes the placeholder together with its trailing underscore first, so no
                    // stray separator is left.
                    fileName = fileName.Replace("[parentname]_", "");
                    fileName = fileName.Replace("[parentname]", "");
                }

                // The requested language is set before the Filename property is assigned.
                cuNewObj.LanguageCode = command.LanguageId;
                cuNewObj.Properties["Filename"].Value = UtilCommon.BuildPagename(fileName, null, cuNewObj.Id);

                // Subpages get the caption prefixed to their own filename, with no placeholder
                // substitution.
                if (cuNewObj.Pages.Count > 0)
                {
                    foreach (Obj cuSubNewObj in cuNewObj.Pages)
                    {
                        var subFileName = caption + cuSubNewObj.Properties["Filename"].Value;
                        cuSubNewObj.Properties["Filename"].Value = UtilCommon.BuildPagename(subFileName, null, cuSubNewObj.Id);
                    }
                }

                // auto update reference
                foreach (Obj subObj in cuNewObj.Objects)
                {
                    // Each sub object's [id] placeholders take that sub object's own id, not the
                    // new page's id.
                    foreach (CUProperty prop in subObj.Properties)
                    {
                        if (!string.IsNullOrWhiteSpace(prop.Value) && prop.Value.IndexOf("[id]", StringComparison.OrdinalIgnoreCase) >= 0)
                            prop.Value = prop.Value.Replace("[id]", subObj.Id.ToString());
                    }
                }
                
                // The create workflow starts only when one is assigned, meaning an Id above 0.
                if (cuNewObj.Events["create"].Workflow.Id > 0)
                    cuNewObj.Events["create"].Workflow.Start();
                
                ObjAdmin.SetDefaultContentProperty(command.TemplatePageId, 0, command.ParentContentListId, 
                    cuNewObj.Id, command.ClientId, command.ContactId, command.ContentPropertyId);

                //set title into content preview (if have real data from content property table)
                Renmenex.ContentUpdate.ContentPropertiesDto contentProperties = cuNewObj.ContentProperties;
                // A title is saved only when a content property row exists. A history log entry is
                // inserted first and its id is linked to the saved language values.
                if (contentProperties != null && contentProperties.Id > 0)
                {
                    var logHistoryId = _contentPropertyService.InsertHistoryLog(cuNewObj.Id, command.ContactId);
                    var propCommand = new SaveContentPropertyLanguageCommand()
                    {
                        ContentPropertiesId = contentProperties.Id,
                        LanguageId = command.LanguageId,
                        ContentName = command.Title,
                        ContentTitle = string.Empty,
                        ImageIdIntroduction = 0,
                        HistoryLogId = logHistoryId,
                        ContactId = command.ContactId
                    };

                    _contentPropertyService.SaveContentPropertyLanguage(propCommand);
                }

                // auto publish page
                cuNewObj.Events["publish"].ContactId = 0;
                // Contact 0 and role 10 are set on the publish event before its workflow starts.
                cuNewObj.Events["publish"].RoleId = 10;
                cuNewObj.Events["publish"].Workflow.Start();

                return Json(new { IsSuccess = true, NewPageId = cuNewObj.Id });
            }
            catch (Exception ex)
            {
                // Only the message is logged. The caller receives a fixed failure text.
                _logger.Error(string.Format("[DataController.cs].CreateContentPage error: {0}", ex.Message));
            }
            return Json(new { IsSuccess = false, Message = "Create page failure" });
        }
    }
}
