/*
 * Creates one calendar entry as a content item by copying a content template into a content list,
 * then naming it from the begin date and title and recording its properties. The caller builds the
 * object with the service and the raw date and time strings, sets the public ids, and calls
 * Import. Import reports success only when CopyContent hands back the copy. CopyContent copies the
 * template, fills the filename placeholders, and sets captions and a history log entry. It then
 * stores the default and calendar properties and the publish list page, and starts the publish
 * workflow if asked. Any failure inside it is logged and turns into a null result.
 */
using System;
using Renmenex.ContentProperty.Domain;
using Renmenex.ContentProperty.Domain.Dto;
using Renmenex.ContentProperty.Services;
using Renmenex.ContentUpdate;
using NLog;

namespace Renmenex.ContentProperty.Web.Lib
{
    public class ImportCalendar
    {
        /// <summary>
        /// Shared by all instances; Import logs failures at Debug level, CopyContent at Error
        /// level.
        /// </summary>
        private static Logger _logger = LogManager.GetCurrentClassLogger();

        /// <summary>
        /// The raw strings are kept and parsed again on every read of BeginDate and EndDate.
        /// </summary>
        private readonly string _beginDate;
        private readonly string _beginTime;
        private readonly string _endDate;
        private readonly string _endTime;
        private IContentPropertyService _contentPropertyService;

        public ImportCalendar(IContentPropertyService contentPropertyService, string beginDate, string beginTime, string endDate, string endTime)
        {
            _contentPropertyService = contentPropertyService;

            _beginDate = beginDate;
            _beginTime = beginTime;
            _endDate = endDate;
            _endTime = endTime;
        }

        public int LanguageId { get; set; }
        public int ContentListId { get; set; }
        public int ClientId { get; set; }
        public int ContactId { get; set; }
        public int ContentPropertiesId { get; set; }
        public int PropertyBasicId { get; set; }
        public int ObjWebId { get; set; }
        public bool IsPublish { get; set; }
        public int ContentTypeLibrayId { get; set; }

        public string Title { get; set; }
        public int MeetingPlaceId { get; set; }

        /// <summary>
        /// Joins the date and time strings with a space and trims, so an empty time leaves only the
        /// date text to parse. A blank date gives null even when a time is set.
        /// </summary>
        public DateTime? BeginDate
        {
            get
            {
                if(!string.IsNullOrWhiteSpace(_beginDate))
                {
                    string value = string.Format("{0} {1}", _beginDate, _beginTime).Trim();
                    return Domain.Utility.ParseDate(value, 0);
                }

                return null;
            }
        }

        /// <summary>
        /// Follows the same rule as BeginDate, using the end strings.
        /// </summary>
        public DateTime? EndDate
        {
            get
            {
                if(!string.IsNullOrWhiteSpace(_endDate))
                {
                    string value = string.Format("{0} {1}", _endDate, _endTime).Trim();
                    return Domain.Utility.ParseDate(value, 0);
                }

                return null;
            }
        }

        /// <summary>
        /// Returns true only when CopyContent returns a copy; any exception that escapes it is
        /// logged and yields false.
        /// </summary>
        public bool Import()
        {
            bool result = false;

            try
            {
                Obj content = CopyContent();

                result = content != null;
            }
            catch(System.Exception ex)
            {
                _logger.Debug(string.Format("Import: {0}", ex.Message));
            }

            return result;
        }

        private Obj CopyContent()
        {
            Obj objCopy = null;

            // Without a template id or a target list there is nothing to copy, so null is returned
            // before any work is done.
            if (ContentTypeLibrayId == 0)
                return null;
            if (ContentListId == 0)
                return null;

            try
            {
                Obj obj = new Obj(ContentTypeLibrayId);
                objCopy = new ObjAdmin(obj).Copy(ContentListId, true);

                // Name and id are joined with no separator, so a copy named "event" with id 57
                // gives "event57".
                string objName = string.Format("{0}{1}", objCopy.ObjName, objCopy.Id);
                // The template filename is lowercased before the replacements, so placeholders
                // match in any case, while the inserted id, name and parent name keep their own
                // case.
                string filename = objCopy.Properties["Filename"].Value.ToLower();

                // erstaz '[id]' mit der id der Inhalt
                filename = filename.Replace("[id]", objCopy.Id.ToString());

                // With no begin date the name starts with a space. The filename uses the trimmed
                // name, and the caption is built from the untrimmed one.
                string name_with_date = BeginDate.HasValue ? BeginDate.Value.ToString("dd-MM-yyyy") : string.Empty;
                string _title = !string.IsNullOrWhiteSpace(Title) ? Title : string.Empty;
                string name = string.Format("{0} {1}", name_with_date, !string.IsNullOrWhiteSpace(_title) ? _title : objCopy.ObjName);

                // ersatz [name] mit der name des Inhalt
                filename = filename.Replace("[name]", name.Trim());

                string caption = ContentUpdate.Utility.RemoveInvalidCharsForDirectoryName(name);

                if(objCopy.ParentPages.Count != 0)
                {
                    // ersatz '[parentname]' mit der name der parent
                    filename = filename.Replace("[parentname]", ((Obj)objCopy.ParentPages[1]).ObjName);
                }
                else
                {
                    // "[parentname]_" is removed first so that no stray underscore is left behind;
                    // the second call catches the placeholder with no underscore.
                    filename = filename.Replace("[parentname]_", "");
                    filename = filename.Replace("[parentname]", "");
                }

                // The copy's name becomes the cleaned name-plus-id, with runs of '-' reduced to
                // one when the result is not empty.
                objCopy.ObjName = ContentUpdate.Utility.ReplaceCharacter(objName);
                if(!string.IsNullOrEmpty(objCopy.ObjName))
                    objCopy.ObjName = UtilCommon.ReplaceMultiCharactersToOne(objCopy.ObjName, '-');

                // For LangType 0 or 2, the caption is written once under the default language and
                // the page captions for that language are deleted. Otherwise the same caption is
                // written under each language of the copy.
                int i = objCopy.Properties["Caption"].LangType, languageCodeDefault = UtilCommon.GetDefaultLanguage();
                if (i == 0 || i == 2)
                {
                    objCopy.LanguageCode = languageCodeDefault;
                    objCopy.Caption = caption;

                    ContentUpdate.Utility.DeletePageCaptions(objCopy.Id, languageCodeDefault);
                }
                else
                {
                    foreach(Language l in objCopy.Languages)
                    {
                        objCopy.LanguageCode = l.Id;
                        objCopy.Caption = caption;
                    }
                }
                // Resets the language to the default after either branch, so the steps below work
                // under it.
                objCopy.LanguageCode = languageCodeDefault;

                // filename prüfen, damit keine doppelten Dateinamen in dem Verzeichnis existieren
                objCopy.Properties["Filename"].Value = UtilCommon.GetValidFilename(ContentUpdate.Utility.RemoveInvalidCharsForDirectoryName(filename), "file", true);

                if(objCopy.Pages.Count > 0)
                {
                    foreach(Obj pagex in objCopy.Pages)
                    {
                        // Each sub-page's filename gets the copy's new name as a prefix.
                        pagex.Properties["Filename"].Value = string.Concat(objCopy.ObjName, pagex.Properties["Filename"].Value);
                    }
                }

                // properties von objects prüfen und id setzen
                foreach(Obj o in objCopy.Objects)
                {
                    foreach(CUProperty p in o.Properties)
                    {
                        // The value is filled with the id of the contained object o, not with the
                        // copy's id.
                        if(!string.IsNullOrWhiteSpace(p.Value) && p.Value.IndexOf("[id]", StringComparison.OrdinalIgnoreCase) >= 0)
                            p.Value = p.Value.Replace("[id]", o.Id.ToString());
                    }
                }

                // The create workflow is started only when one is attached, shown by an id above
                // zero.
                if(objCopy.Events["create"].Workflow.Id > 0)
                    objCopy.Events["create"].Workflow.Start();

                // HistoryLog
                int historyLogId = _contentPropertyService.InsertHistoryLog(objCopy.Id, ContactId);

                // set default content_tab_categories, content_tab_mimelist, content_tab_fields
                int parentContentId = ContentUpdate.Utility.GetDirectParentId(ContentListId, CUClass.ContentList);
                // The defaults are set from the template id, the list's direct parent, the list,
                // and the new copy. The class's PropertyBasicId property is used only here.
                ObjAdmin.SetDefaultContentProperty(ContentTypeLibrayId, parentContentId, ContentListId, objCopy.Id, 0, ContactId, PropertyBasicId);

                ContentUpdate.ContentPropertiesDto cp = objCopy.ContentProperties;
                // Calendar data is stored only when the copy has a content-properties record. The
                // command's PropertyBasicId comes from the copy's ContentPropertyId, and the same
                // history log id is passed on.
                if(cp != null && cp.Id > 0)
                {
                    // neue importieren
                    ImportCalendarContentCommand cmd = new ImportCalendarContentCommand()
                    {
                        ClientId = ClientId,
                        ContactId = ContactId,
                        ContactLoginGroupId = 0,
                        ContentName = Title,
                        ContentPropertiesId = cp.Id,
                        DateAppointmentFrom = BeginDate,
                        DateAppointmentTo = EndDate,
                        HistoryLogId = historyLogId,
                        LanguageId = LanguageId,
                        MeetingPlaceId = MeetingPlaceId,
                        ObjWebId = ObjWebId,
                        PropertyBasicId = objCopy.ContentPropertyId
                    };

                    _contentPropertyService.ImportCalendarContent(cmd);
                }

                // Runs whether or not the calendar data was stored, and shares the history log id
                // created above.
                _contentPropertyService.SavePublishListPage(new SaveObjContentPropertiesCommand()
                {
                    ClientId = ClientId, 
                    ContactId = ContactId,
                    LanguageId = LanguageId,
                    ObjId = objCopy.Id,
                    IsSelectionDefinition = false
                }, historyLogId);

                // Publishing needs both IsPublish and a publish workflow with an id above zero.
                // Only the first task named "publish" in any case is set to publish all sub-pages,
                // images and files, and then the workflow is started.
                if(IsPublish)
                {
                    if(objCopy.Events["publish"].Workflow.Id > 0)
                    {
                        foreach(Task t in objCopy.Events["publish"].Workflow.Tasks)
                        {
                            if(t.Name.Equals("publish", StringComparison.CurrentCultureIgnoreCase))
                            {
                                t["PublishSubPages"].Value = "all";
                                t["PublishImages"].Value = "all";
                                t["PublishFiles"].Value = "all";
                                break;
                            }
                        }

                        objCopy.Events["publish"].Workflow.Start();
                    }
                }
            }
            catch(System.Exception ex)
            {
                _logger.Error(string.Format("CopyContent: {0}", ex.Message));
                // A failure after the copy was made still leaves Import reporting false.
                objCopy = null;
            }

            return objCopy;
        }
    }
}
