/*
 * Serves the content property editor: Index builds the page model, and the POST actions return
 * partial views that the page loads afterwards. LoadStructures assembles the structures partial in
 * a fixed order. It first loads the object's stored values, then the structures, then the menu and
 * contact data sources, and finally fills each structure's detail values from all of them. The
 * helper methods share no state except the injected services. Each action rebuilds its data from
 * the request and those services.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Mvc;
using Renmenex.ContentProperty.Domain.Data;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Domain.Setting;
using RService = Renmenex.ContentProperty.Render.Service;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentProperty.Services.Dto;
using Renmenex.ContentProperty.Web.Lib;
using Renmenex.ContentProperty.Web.Models;
using Renmenex.ContentUpdate;
using Renmenex.Utility.Extension;

namespace Renmenex.ContentProperty.Web.Controllers
{
   /// <summary>
   /// MVC controller with no per-request fields; every action gathers its own data through the
   /// services passed to the constructor.
   /// </summary>
   public class HomeController : Controller
   {
      /// <summary>
      /// _contentPropertyService supplies basics, values, settings and structures,
      /// _baseContentPropertyService the shared lookup sources, _data the related pages, and
      /// _xmlService property data, read only in the intranet branch of LoadStructures.
      /// </summary>
      private readonly IContentPropertyService _contentPropertyService;
      private readonly IBaseContentPropertyService _baseContentPropertyService;
      private readonly IDataService _data;
      private readonly IXmlService _xmlService;

      public HomeController(IContentPropertyService contentPropertyService, IBaseContentPropertyService baseContentPropertyService, IDataService data, IXmlService xmlService)
      {
         _contentPropertyService = contentPropertyService;
         _baseContentPropertyService = baseContentPropertyService;
         _data = data;
         _xmlService = xmlService;
      }

      /// <summary>
      /// Missing objParentId and uniqueId become 0, so later code can read .Value. In the intranet
      /// environment the parent page is taken from objParentId, or from uniqueId for files.
      /// </summary>
      public ActionResult Index(int propertyBasicId, int objId, Int32? objParentId, int languageId,
         bool? isSelectionDef, int classId, int? parentPageId, int? contactId, int? uniqueId)
      {
         // After this uniqueId always has a value, so the later HasValue checks pass and only the
         // non-zero test decides.
         uniqueId = uniqueId.GetValueOrDefault();
         var cmd = new GetPropertyBasicByIdCommand { PropertyBasicId = propertyBasicId, LanguageId = languageId };
         objParentId = objParentId.GetValueOrDefault();

         // propertyBasic may be null; then the model has no PropertyBasic and clientId stays 0
         // when the contact is resolved below.
         var propertyBasic = _contentPropertyService.GetPropertyBasicById(cmd);
         var clientId = 0;
         var model = new PropertyBasicModel
                        {
                           ObjId = objId,
                           LanguageId = languageId,
                           ObjParentId = objParentId.Value,
                           IsSelectionDefinition = isSelectionDef.HasValue && isSelectionDef.Value,
                           IsIntranetEnvironment = SettingHelper.IsIntranetEnvironmentRunning()
                        };

         // Calendar import, the delete checkbox and UrlPath are set only outside the intranet
         // environment; inside it they keep their default values.
         if (!model.IsIntranetEnvironment)
         {
            model.IsAllowCalendarImport = IsAllowCalendarImport(objId);
            model.IsAllowShowDeleteCheckbox = IsAllowDisplayDeleteCheck(objId);

            if (HttpContext.Request.Url != null)
            {
               string uriPath = HttpContext.Request.Url.AbsoluteUri;
               // UrlPath keeps everything in the absolute URL before the first case-insensitive
               // occurrence of "ContentProperty", ending just before that segment.
               model.UrlPath = uriPath.Substring(0, uriPath.IndexOf("ContentProperty", StringComparison.OrdinalIgnoreCase));
            }
         }

         // uniqueId replaces an objId of -1 when it is non-zero, e.g. objId -1 with uniqueId 57
         // gives ObjId 57. The calendar, delete and contact checks still use the original objId.
         if (model.ObjId == -1 && uniqueId.HasValue && uniqueId.Value != 0)
         {
            model.ObjId = uniqueId.Value;
         }

         if (propertyBasic != null)
         {
            model.PropertyBasic = propertyBasic;
            clientId = propertyBasic.ClientId;
         }

         // A non-zero objParentId overrides parentPageId. For a File, a non-zero uniqueId is
         // checked second and so wins over objParentId.
         if (model.IsIntranetEnvironment)
         {
            if (objParentId.HasValue && objParentId.Value != 0)
               parentPageId = objParentId;

            if (classId == (int)CUClass.File && uniqueId.HasValue && uniqueId.Value != 0)
               parentPageId = uniqueId;
         }

         model.ObjClassId = classId;
         model.ParentPageId = parentPageId;
         // A positive contactId from the request is kept; otherwise the contact is resolved
         // through SecurityHelper for clientId, which is 0 when no property basic was found.
         model.ContactId = contactId.HasValue && contactId.Value > 0
                              ? contactId.Value
                              : SecurityHelper.GetContactId(clientId);

         //讀取負責人名單
         var isLoadContacts = false;
         // Only Page objects ask the service whether panel contacts may load; for every other
         // class the view gets false.
         if (model.ObjClassId == (int)CUClass.Page)
         {
            isLoadContacts = _contentPropertyService.AllowLoadPanelContacts(objId);
         }

         ViewBag.IsLoadContacts = isLoadContacts;

         return View(model);
      }

      /// <summary>
      /// The AllowCalendarImport property counts as enabled for "true" in any letter case or for
      /// "1"; any other value gives false.
      /// </summary>
      private bool IsAllowCalendarImport(int objId)
      {
         var obj = new Obj(objId);
         return (obj.Properties["AllowCalendarImport"].Value.ToLower() == "true" ||
                 obj.Properties["AllowCalendarImport"].Value == "1");
      }

      /// <summary>
      /// Same rule as the calendar check, applied to the AllowSameLocationDelete property.
      /// </summary>
      private bool IsAllowDisplayDeleteCheck(int objId)
      {
         var obj = new Obj(objId);
         return (obj.Properties["AllowSameLocationDelete"].Value.ToLower() == "true" ||
                 obj.Properties["AllowSameLocationDelete"].Value == "1");
      }

      /// <summary>
      /// Lists related pages only for a positive id whose object is a Page; a missing, zero or
      /// negative id, or any other class, yields no items.
      /// </summary>
      public PartialViewResult RelatedContentList(int? id)
      {
         id = id.GetValueOrDefault();
         var relatedContentList = new List<Obj>();
         if (id > 0)
         {
            var obj = new Obj(id.Value);
            if (obj.ClassId == (int)CUClass.Page)
            {
               var list = _data.LoadRelatedPages(id.Value);

               // Non-positive ids returned by LoadRelatedPages are dropped before each remaining
               // id is loaded as an Obj.
               relatedContentList.AddRange(list.Where(i => i > 0).Select(i => new Obj(i)));
            }
         }

         // When nothing is related, the view receives null instead of an empty list.
         return PartialView(relatedContentList.Count > 0 ? relatedContentList : null);
      }

      /// <summary>
      /// Steps run in order: values load before structures because a found value's ObjId replaces
      /// command.ObjId. The menu and contact sources must exist before SetDetailValues reads them.
      /// </summary>
      [HttpPost]
      public PartialViewResult LoadStructures(GetPropertyStructureByBasicCommand command)
      {
         // The bound command is changed in place: a missing contact is resolved for the client,
         // and IsActive is forced to true for the structure query.
         command.ContactId =
            command.ContactId > 0 ? command.ContactId : SecurityHelper.GetContactId(command.ClientId);
         command.IsActive = true;

         var structureModel = new PropertyStructureModel();

         // valueCommand copies the fields before ObjId can be replaced, so the values are looked
         // up with the requested id.
         var valueCommand = new GetContentObjValueCommand
                               {
                                  ClientId = command.ClientId,
                                  ObjId = command.ObjId,
                                  LanguageId = command.LanguageId,
                                  ObjParentId = command.ObjParentId,
                                  IsSelectionDefinition = command.IsSelectionDefinition
                               };

         // Only in the intranet environment is PropertyDataSource loaded from _xmlService;
         // elsewhere it stays unset and SetDetailValues receives it that way.
         if (SettingHelper.IsIntranetEnvironmentRunning())
         {
            // The parent falls back to ParentPageId when ObjParentId is 0. For a File whose ObjId
            // and ParentPageId are both negative, ParentPageId is used even when ObjParentId is
            // set, e.g. ObjParentId 12 and ParentPageId -3 give -3.
            var propObjParentId = command.ObjParentId;
            if (propObjParentId == 0)
               propObjParentId = command.ParentPageId;

            if (command.ClassId == (int)CUClass.File && command.ObjId < 0 && command.ParentPageId < 0)
            {
               propObjParentId = command.ParentPageId;
            }

            valueCommand.PropertyDataSource = _xmlService.LoadProperty(command.ObjId, command.IsSelectionDefinition, propObjParentId);
         }

         // Checked with the requested ObjId, before the value lookup may replace it.
         ViewBag.PropIsSaved = _contentPropertyService.CheckObjPropIsSaved(command.ObjId, command.ClientId);

         structureModel.ContentObjValue = _contentPropertyService.GetContentObjValues(valueCommand);

         // Settings load only when values were found, and they are keyed by the value record's Id
         // rather than by the object id.
         if (structureModel.ContentObjValue != null)
            structureModel.ContentSettings = _contentPropertyService.GetContentSettings(command.ClientId,
                                                                                        structureModel.ContentObjValue.Id);

         // A positive ObjId from the stored values replaces the requested one, so the structures
         // and detail values are read for that object.
         if (structureModel.ContentObjValue != null && structureModel.ContentObjValue.ObjId > 0)
            command.ObjId = structureModel.ContentObjValue.ObjId;

         structureModel.Structures = _contentPropertyService.GetPropertyStructureByBasic(command);

         var cmd = new GetBaseContentPropertyCommand
                      {
                         ClientId = command.ClientId,
                         ContactId = command.ContactId,
                         LanguageId = command.LanguageId,
                         ObjWebId = command.ObjWebId
                      };

         // Built from cmd, which carries the client, contact, language and web object id but no
         // ObjId.
         structureModel.PropertySources = GetPropertyMenuTextboxSource(cmd, structureModel.Structures);

         structureModel.ExtendDataSources = MakeExtendDataSource(command);

         SetDetailValues(command, structureModel.Structures, valueCommand.PropertyDataSource, structureModel.ExtendDataSources, structureModel.PropertySources);

         // The contact name is exposed only for objects that are not selection definitions, and
         // only when the contact is found; ContactId is the possibly resolved id from above.
         if (!command.IsSelectionDefinition)
         {
            var service = new RService();
            var contact = service.GetContactById(command.ContactId, command.LanguageId);
            if (contact != null)
            {
               ViewBag.ContactName = contact.Fullname;
               ViewBag.ContactId = command.ContactId;
            }
         }

         return PartialView("./Partial/Structures", structureModel);
      }

      private void SetDefaultContentFromParent(ObjFullPropertyDto selectedData, GetPropertyStructureByBasicCommand command)
      {
         var parentId = command.ParentPageId;
         var contactId = command.ContactId;
      }

      private void SetCurrentContactForAuthorAndOwner(ObjFullPropertyDto selectedData, int contactId)
      {
         if (selectedData == null) selectedData = new ObjFullPropertyDto();

         if (contactId > 0)
         {
            if (
               (selectedData.Accesses == null ||
                (selectedData.Accesses != null && !selectedData.Accesses.Any()) ||
                !selectedData.Accesses.Exists(a => a.fk_CONT_Data_Contact_id == contactId)))
            {
               // 第一筆編輯者預設為登入的聯絡人
               if (selectedData.Accesses == null) selectedData.Accesses = new List<DataObjAccess>();
               selectedData.Accesses.Add(new DataObjAccess
                                            {
                                               fk_CONT_Data_Contact_id = contactId,
                                               fk_UNDA_Base_ContactLoginRole_id = 1 // 權限預設為 author
                                            });
            }
            if (
               (selectedData.Authors == null ||
                (selectedData.Authors != null && !selectedData.Authors.Any()) ||
                !selectedData.Authors.Exists(a => a.fk_CONT_Data_Contact_id == contactId)))
            {
               // 第一筆當前負責人預設為登入的聯絡人
               if (selectedData.Authors == null) selectedData.Authors = new List<DataObjContentAuthor>();
               selectedData.Authors.Add(new DataObjContentAuthor
                                           {
                                              fk_CONT_Data_Contact_id = contactId,
                                           });
            }
         }
      }

      /// <summary>
      /// One command holds the request fields and all prepared sources. It is reused for every
      /// structure, so each structure's details are filled from the same data.
      /// </summary>
      private void SetDetailValues(GetPropertyStructureByBasicCommand command, List<Domain.Base.PropertyStructure> propertyStructures,
         ObjFullPropertyDto propertyDataSource, ExtendDataSourceDto contactDataSources,
         List<ContentPropertySourceDto> contentDataSources)
      {
         var detailCommand = new SetDetailValuesCommand
                                {
                                   ClientId = command.ClientId,
                                   ContactId = command.ContactId,
                                   ObjId = command.ObjId,
                                   ObjWebId = command.ObjWebId,
                                   LanguageId = command.LanguageId,
                                   IsSelectionDefinition = command.IsSelectionDefinition,
                                   PropertyDataSource = propertyDataSource,
                                   ContactDataSources = contactDataSources,
                                   ContentDataSources = contentDataSources,
                                };

         propertyStructures.ForEach(structure =>
         {
            _contentPropertyService.SetDetailValues(detailCommand, structure.PropertyDetails);
         });
      }

      /// <summary>
      /// Fetches at most one source per PropertyFieldKey across all structures; e.g. details with
      /// keys A, B, A cause two lookups when both are found. A key whose source is null is not
      /// stored, so a later detail with that key asks again.
      /// </summary>
      private List<ContentPropertySourceDto> GetPropertyMenuTextboxSource(GetBaseContentPropertyCommand command, List<Domain.Base.PropertyStructure> propertyStructures)
      {
         var contentPropertySources = new List<ContentPropertySourceDto>();

         if (propertyStructures == null) return contentPropertySources;
         foreach (var structure in propertyStructures)
         {
            if (structure.PropertyDetails == null) continue;
            foreach (var detail in structure.PropertyDetails)
            {
               // 防止一個內容被相同的資料來源，多次取得
               if (contentPropertySources.All(s => s.PropertyFieldKey != detail.PropertyFieldKey))
               {
                  var dataSource = _baseContentPropertyService.GetBaseContentDataSource(command, detail.PropertyFieldKey);
                  if (dataSource == null) continue;

                  var source = new ContentPropertySourceDto
                                  {
                                     BaseContentDataSources = dataSource,
                                     PropertyFieldKey = detail.PropertyFieldKey,
                                  };
                  contentPropertySources.Add(source);
               }

            }
         }
         return contentPropertySources;
      }

      /// <summary>
      /// Loads contacts, logins and login groups for the client, then converts each into the form
      /// the view uses. The login groups feed both their own list and the group type tree.
      /// </summary>
      private ExtendDataSourceDto MakeExtendDataSource(GetPropertyStructureByBasicCommand command)
      {
         var extendDataSource = new ExtendDataSourceDto();

         var contacts = _baseContentPropertyService.GetContacts(new GetContactCommand { LanguageId = command.LanguageId, ClientId = command.ClientId });
         var contactLogins = _baseContentPropertyService.GetContactLogins(new GetContactLoginCommand { ClientId = command.ClientId, ObjWebId = command.ObjWebId });
         var contactLoginGroups = _baseContentPropertyService.GetContactLoginGroups(new GetContactLoginGroupCommand
                                                {
                                                   ClientId = command.ClientId,
                                                   ContactId = command.ContactId,
                                                   ObjWebId = command.ObjWebId,
                                                   LanguageId = command.LanguageId
                                                });

         extendDataSource.Contacts = _baseContentPropertyService.MakeContactsDataSource(contacts);
         extendDataSource.ContactLogins = _baseContentPropertyService.MakeContactLoginsDataSource(contactLogins);
         extendDataSource.ContactLoginGroups = _baseContentPropertyService.MakeContactLoginGroupsDataSource(contactLoginGroups);
         extendDataSource.GroupTypeTree = _baseContentPropertyService.MakeGroupTypeTree(contactLoginGroups);
         extendDataSource.GroupTypes = _baseContentPropertyService.GetGroupTypes(command.ClientId, command.LanguageId);

         return extendDataSource;
      }

      /// <summary>
      /// The service fills total through the out parameter alongside the returned rows; both are
      /// passed to the partial, total and language through ViewBag.
      /// </summary>
      [HttpPost]
      public PartialViewResult ViewConfirmResult(ViewConfirmContactCriteria criteria)
      {
         var total = 0;
         var listData = _contentPropertyService.GetViewConfirmContact(criteria, out total);

         ViewBag.Total = total;
         ViewBag.LanguageId = criteria.LanguageId;

         return PartialView("./Partial/ViewConfirmResult", listData);
      }

      [HttpGet]
      public PartialViewResult ImportContent(ImportContentModel model)
      {
         return PartialView("./Partial/ImportContent", model);
      }
   }
}
