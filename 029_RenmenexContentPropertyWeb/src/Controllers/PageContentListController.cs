/*
 * Builds the page-content list view for one parent object. Index loads the stored list items and
 * adds the parent's active direct child pages that belong to no content list. It sorts the items
 * newest first and works out which property fields and how many table columns the view shows.
 * Child pages become items through LoadItemData, which reads their content properties via
 * _controlService. The field list comes from the property structure named by the parent object's
 * ContentPropertyID property, and TotalColumn grows with each optional field that structure
 * defines.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Linq;
using System.Web.Mvc;
using Renmenex.ContentProperty.Domain.Base;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Render;
using Renmenex.ContentProperty.Render.Domain;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentProperty.Web.ViewModel;
using Renmenex.ContentUpdate;

namespace Renmenex.ContentProperty.Web.Controllers
{
    public class PageContentListController : Controller
    {
        private IDataService _data;
        private readonly IContentPropertyService _contentPropertyService;
        /// <summary>
        /// Built from the "DSN" app setting each time the controller is constructed; only
        /// LoadItemData uses it, to read the content properties of child pages.
        /// </summary>
        private Service _controlService;

        public PageContentListController(IDataService data, IContentPropertyService contentPropertyService)
        {
            _data = data;
            _contentPropertyService = contentPropertyService;
            _controlService = new Service(ConfigurationManager.AppSettings["DSN"]);
        }

        public ActionResult Index(int? Id, int? webId, int? langId, string caption)
        {
            // Missing route values fall back to 0. With Id 0 no child pages are added, but the
            // ContentPropertyID lookup still runs on Obj(0).
            if (!Id.HasValue)
                Id = 0;
            if (!webId.HasValue)
                webId = 0;
            if (!langId.HasValue)
                langId = 0;
            var psList = _data.LoadContentPageListWithAllProperties(Id.Value, ContentUpdate.Utility.GetClientIdFromCuSetting(),
                (int)CUClass.Page, Identity.ContactId, langId.Value);

            var model = new PageContentListItem()
            {
                Header = caption,
                LangId = langId.Value,
                Items = new List<PageContentItem>(),
                FieldList = new Dictionary<string, string>(),
                TotalColumn = 6
            };

            // The empty list set above is replaced by psList itself, so items added below are also
            // added to psList.
            model.Items = psList;
            var currentObj = new Obj(Id.Value);

            if (Id > 0)
            {

                var children = currentObj.GetActiveDirectChildObjectsNotInAnyContentList((int)CUClass.Page);
                foreach (Obj item in children)
                {
                    // Skips children that are already listed. Because model.Items and psList are
                    // the same list, a child that appears twice in the children result is still
                    // added only once.
                    if (!psList.Exists(o => o.ObjId == item.Id))
                    {
                        var addItem = LoadItemData(item.Id, langId.Value);
                        // LoadItemData returns null when no content properties come back, and such
                        // children are left out. It sets IsHighlight to true, so it is reset here
                        // for orphaned items.
                        if (addItem != null)
                        {
                            addItem.IsHighlight = false;
                            addItem.IsOrphaned = true;
                            model.Items.Add(addItem);
                        }
                    }

                }
            }

            // Sorts newest first. Orphaned items without a content date got DateTime.Now in
            // LoadItemData, so they sort to the top.
            model.Items = model.Items.OrderByDescending(o => o.PublishDate).ToList();

            // Each of these optional fields that the property structure defines adds one column to
            // the base of 6 set on the model.
            var skipFields = new List<string>() { "CoFi_ContentType", "CoFi_ContentOrigin", 
                                                    "CoFi_ContentProject", "CoFi_ContentDossier", 
                                                    "CoFi_ContentTheme", "CoFi_ContentTag", 
                                                    "CoFi_ContentMeetingPlace" , 
            "CoFi_Date_AppointmentFrom", "CoFi_Date_AppointmentTo"};


            int? contentPropertyId = 0;
            int cpId = 0;

            // A missing or non-numeric ContentPropertyID value leaves cpId at 0, which is then
            // sent as PropertyBasicId.
            int.TryParse(currentObj.Properties["ContentPropertyID"].Value, out cpId);
            contentPropertyId = cpId;

            var request = new GetPropertyStructureByBasicCommand()
            {
                ClientId = 0,
                PropertyBasicId = contentPropertyId.Value,
                ContactId = Identity.ContactId,
                LanguageId = langId.Value,
                ObjWebId = webId.Value,
                IsActive = true
            };
            var listPropertyAll = _contentPropertyService.GetPropertyStructureByBasic(request);

            // Maps every field key found in the structure to its label and becomes
            // model.FieldList. For a key seen twice, the first label is kept and the column is
            // counted only once.
            var skipFieldDic = new Dictionary<string, string>();
            if (listPropertyAll != null && listPropertyAll.Count > 0)
            {

                foreach (PropertyStructure itemChilds in listPropertyAll)
                {

                    foreach (var detail in itemChilds.PropertyDetails)
                    {
                        if (!skipFieldDic.ContainsKey(detail.PropertyFieldKey.ToString()))
                        {
                            skipFieldDic.Add(detail.PropertyFieldKey.ToString(), detail.FieldLabel);
                            if (skipFields.Contains(detail.PropertyFieldKey.ToString()))
                            {
                                model.TotalColumn++;
                            }
                        }
                    }
                }
            }

            // When both appointment date fields are present, they count as one column. Example: a
            // structure with CoFi_ContentTag, CoFi_Date_AppointmentFrom and
            // CoFi_Date_AppointmentTo gives 6 + 3 - 1 = 8 columns.
            if (skipFieldDic.ContainsKey("CoFi_Date_AppointmentFrom") && skipFieldDic.ContainsKey("CoFi_Date_AppointmentTo"))
            {
                model.TotalColumn--;
            }
            model.FieldList = skipFieldDic;
            return View(model);
        }

        /// <summary>
        /// Builds a list item from the content properties of a page that is in no content list, or
        /// returns null when none are found.
        /// </summary>
        PageContentItem LoadItemData(int objId, int langId)
        {
            ContentProperties contentProperties = _controlService.GetContentProperties(new Render.Domain.GetContentObjValueCommand()
            {
                ObjId = objId,
                ClientId = 0,
                ContactId = Identity.ContactId,
                LanguageId = langId,
                ObjParentId = 0
            });

            if (contentProperties == null) return null;

            string author = string.Empty;
            // Only the first author's full name is shown; with no authors the field stays empty.
            if (contentProperties.AuthorContacts != null && contentProperties.AuthorContacts.Count > 0)
            {
                author = contentProperties.AuthorContacts[0].Fullname;
            }

            // Falls back to ContentName when ContentTitle is null or empty.
            var title = string.IsNullOrEmpty(contentProperties.ContentTitle) ? contentProperties.ContentName : contentProperties.ContentTitle;

            // List-valued properties are joined with ", " and null lists become empty strings. A
            // missing DateContent becomes the current time.
            return new PageContentItem()
            {
                ObjId = objId,
                ContentTitle = title,
                Authors = author,
                ShortDesc = contentProperties.ContentName,
                Desc = contentProperties.ContentIntroduction,
                PublishDate = contentProperties.DateContent ?? DateTime.Now,
                PageStatus = contentProperties.PageStatus,
                DateValidFrom = contentProperties.DateValidFrom,
                DateValidTo = contentProperties.DateValidTo,
                DateAppointmentFrom = contentProperties.DateAppointmentFrom,
                DateAppointmentTo = contentProperties.DateAppointmentTo,
                MeetingPlaces = contentProperties.MeetingPlace == null ? string.Empty : string.Join(", ", contentProperties.MeetingPlace),
                Dossiers = contentProperties.Dossier == null ? string.Empty : string.Join(", ", contentProperties.Dossier),
                Projects = contentProperties.Projects == null ? string.Empty : string.Join(", ", contentProperties.Projects),
                Tags = contentProperties.Tags == null ? string.Empty : string.Join(", ", contentProperties.Tags),
                Themes = contentProperties.Themes == null ? string.Empty : string.Join(", ", contentProperties.Themes),
                Types = contentProperties.Types == null ? string.Empty : string.Join(", ", contentProperties.Types),
                Origins = contentProperties.Origins == null ? string.Empty : string.Join(", ", contentProperties.Origins),
                IsHighlight = true
            };
        }
    }
}
