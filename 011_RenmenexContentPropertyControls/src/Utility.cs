/*
 * Shared helpers for the content property controls. The formatting helpers turn dates into strings
 * and sort, cap, HTML-encode and join string or contact lists; the DataBinder overloads then
 * replace any blank result with an empty marker span. The context helpers find the object, client,
 * parent object and language ids for a control, according to whether it is a BaseUserControl, sits
 * on a CUPage, or is a CUContainer or CUControl. When a value is not set on the control, they read
 * it from the query string, and the ids feed Service.GetContentProperties. The remaining helpers
 * load content lists through Service, fetch each item's rendered HTML over HTTP and return the
 * items as JSON.
 */
using Renmenex.ContentProperty.Render.Domain;
using Renmenex.ContentUpdate;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Web;
using System.Web.UI;
using Renmenex.ContentProperty.Render;
using System.Web.Configuration;
using System.Net;
using Newtonsoft.Json;
using Renmenex.ContentProperty.Controls.Dto;

namespace Renmenex.ContentProperty.Controls
{
    public static class Utility
    {
        #region Common
        /// <summary>
        /// Marker that the DataBinder overloads return in place of blank text, so an empty field
        /// still leaves an element with a CSS class in the page.
        /// </summary>
        public static string SpanEmptyTag
        {
            get { return "<span class=\"content-property-empty\"></span>"; }
        }
        /// <summary>
        /// Null or empty counts as ascending. Any other text but "asc", in any case, sorts
        /// descending, including "desc" and a typo.
        /// </summary>
        public static bool IsSortAscending(string sortDirection)
        {
            return string.IsNullOrEmpty(sortDirection) || sortDirection.ToLower() == "asc";
        }
        public static string ToString(DateTime? val, string format, string defaultString = null)
        {
            var str = defaultString;
            if (!val.HasValue) return str;

            // At midnight the time part is cut from the format. For example, "dd.MM.yyyy, HH:mm"
            // finds H at index 12, keeps the first 11 characters "dd.MM.yyyy,", drops the comma
            // and gives "dd.MM.yyyy". The check looks at the hour only, so 00:30 loses its time as
            // well. A format that starts with H (index 0) is left whole.
            if (val.Value.Hour == 0)
            {
                var hourIndex = format.IndexOf("H", StringComparison.OrdinalIgnoreCase);
                if (hourIndex > 0)
                {
                    format = format.Substring(0, hourIndex - 1).Replace(",", "").Trim();
                }
            }
            str = val.Value.ToString(format);
            return str;
        }
        /// <summary>
        /// A null list returns defaultString without encoding, while an empty list returns an empty
        /// string. Items are sorted with the default string comparer and cut to maxItem only when
        /// it is positive. Each item is HTML-encoded before joining.
        /// </summary>
        public static string ToString(IEnumerable<string> sourceList, string sortDirection, string separator, int maxItem = 0, string defaultString = null)
        {
            var str = defaultString;
            if (sourceList == null) return str;
            var sourceOrderBy = IsSortAscending(sortDirection) ? sourceList.OrderBy(c => c) : sourceList.OrderByDescending(c => c);
            var sources = maxItem > 0 ? sourceOrderBy.Take(maxItem).ToArray() : sourceOrderBy.ToArray();
            return string.Join(separator, sources.Select(HttpUtility.HtmlEncode));
        }
        /// <summary>
        /// Works like the string overload, but contacts are sorted and printed by Fullname.
        /// </summary>
        public static string ToString(IEnumerable<Contact> sourceList, string sortDirection, string separator, int maxItem = 0, string defaultString = null)
        {
            var str = defaultString;
            if (sourceList == null) return str;
            var sourceOrderBy = IsSortAscending(sortDirection) ? sourceList.OrderBy(c => c.Fullname) : sourceList.OrderByDescending(c => c.Fullname);
            var sources = maxItem > 0 ? sourceOrderBy.Take(maxItem).Select(c => c.Fullname).ToArray() : sourceOrderBy.Select(c => c.Fullname).ToArray();
            return string.Join(separator, sources.Select(HttpUtility.HtmlEncode));
        }

        #endregion

        public static int CurrentContactId
        {
            get { return Identity.ContactId; }
        }
        /// <summary>
        /// An explicit clientId of 0 is kept because the test is &gt;= 0, while objParentId must be
        /// positive to be used. Null or rejected values come from the control. The method returns
        /// null, without calling the service, when no Obj can be found for the control.
        /// </summary>
        public static ContentProperties CreateContentProperties(Control parentControl, int? clientId, int? objParentId)
        {
            var clientIndex = clientId.HasValue && clientId.Value >= 0 ? clientId.Value : GetClientIdFromParent(parentControl);
            var objParentIndex = objParentId.HasValue && objParentId.Value > 0 ? objParentId.Value : GetObjParentIdFromParent(parentControl);
            var obj = GetObj(parentControl);

            return obj != null ? CreateContentProperties(clientIndex, objParentIndex, obj.Id, obj.LanguageCode) : null;
        }

        public static ContentProperties CreateContentProperties(int clientId, int objParentId, int objId, int languageId)
        {
            return CreateContentProperties(clientId, objParentId, objId, languageId, false);
        }

        /// <summary>
        /// Every request carries the current contact id from Identity, so each lookup is tied to
        /// the current contact.
        /// </summary>
        public static ContentProperties CreateContentProperties(int clientId, int objParentId, int objId, int languageId, bool IsSelectionDefinition)
        {
            var service = new Service();
            var props = new GetContentObjValueCommand()
            {
                ClientId = clientId,
                ObjParentId = objParentId,
                ObjId = objId,
                LanguageId = languageId,
                ContactId = CurrentContactId,
                IsSelectionDefinition = IsSelectionDefinition
            };

            return service.GetContentProperties(props);
        }
        /// <summary>
        /// Matches only when the immediate base type of the control, or of its page, is CUPage, so
        /// a class derived two levels from CUPage is not found. The control itself is preferred
        /// over its Page.
        /// </summary>
        private static CUPage GetCuPage(Control parentControl)
        {
            CUPage cuPage = null;
            if (parentControl != null)
            {
                if (parentControl.GetType().BaseType == typeof(CUPage) || (parentControl.Page != null && parentControl.Page.GetType().BaseType == typeof(CUPage)))
                {
                    cuPage = parentControl.GetType().BaseType == typeof(CUPage) ? (CUPage)parentControl : (CUPage)parentControl.Page;
                }
            }
            return cuPage;
        }
        /// <summary>
        /// Tried in order: the CUPage's MyCUPage, then a CUContainer's Container, then a
        /// CUControl's Obj, each matched by immediate base type. Any other control yields null.
        /// </summary>
        public static Obj GetObj(Control parentControl)
        {
            Obj obj = null;
            if (parentControl != null)
            {
                if (parentControl.GetType().BaseType == typeof(CUPage) || (parentControl.Page != null && parentControl.Page.GetType().BaseType == typeof(CUPage)))
                {
                    var cuPage = GetCuPage(parentControl);
                    if (cuPage != null) obj = cuPage.MyCUPage;
                }
                else if (parentControl.GetType().BaseType == typeof(CUContainer))
                {
                    var cuContainer = (CUContainer)parentControl;
                    obj = cuContainer.Container;
                }
                else if (parentControl.GetType().BaseType == typeof(CUControl))
                {
                    var cuControl = (CUControl)parentControl;
                    obj = cuControl.Obj;
                }
            }
            return obj;
        }
        /// <summary>
        /// Checks only the control passed in and does not walk up the control tree.
        /// </summary>
        public static BaseUserControl GetBaseUserControlParent(Control parentControl)
        {
            if (parentControl != null && parentControl is BaseUserControl) return (BaseUserControl)parentControl;
            return null;
        }
        /// <summary>
        /// A BaseUserControl supplies its LanguageId. Otherwise the LanguageCode of the control's
        /// Obj is used, and 0 when there is no Obj.
        /// </summary>
        public static int GetLanguageIdFromParent(Control parentControl)
        {
            var languageId = 0;

            var parentUserCtrl = GetBaseUserControlParent(parentControl);

            if (parentUserCtrl != null) languageId = parentUserCtrl.LanguageId;
            else
            {
                var obj = GetObj(parentControl);
                languageId = obj != null ? obj.LanguageCode : 0;
            }
            return languageId;
        }
        /// <summary>
        /// For a BaseUserControl the id is its BaseClientId. Otherwise it is read from the clientId
        /// query value of the CUPage. It is 0 when there is no page or the value doesn't parse,
        /// because TryParse writes 0 on failure.
        /// </summary>
        public static int GetClientIdFromParent(Control parentControl)
        {
            var clientId = 0;
            if (parentControl != null)
            {
                if (parentControl is BaseUserControl)
                {
                    var parentUserCtrl = GetBaseUserControlParent(parentControl);
                    clientId = parentUserCtrl != null ? parentUserCtrl.BaseClientId : 0;
                }
                else
                {
                    var cuPage = GetCuPage(parentControl);
                    if (cuPage != null) int.TryParse(cuPage.Request.QueryString["clientId"], out clientId);
                }
            }
            return clientId;
        }
        /// <summary>
        /// Same lookup as GetClientIdFromParent, using ObjParentId and the objParentId query value.
        /// </summary>
        public static int GetObjParentIdFromParent(Control parentControl)
        {
            var objParentId = 0;

            if (parentControl != null)
            {
                if (parentControl is BaseUserControl)
                {
                    var parentUserCtrl = GetBaseUserControlParent(parentControl);
                    objParentId = parentUserCtrl != null ? parentUserCtrl.ObjParentId : 0;
                }
                else
                {
                    var cuPage = GetCuPage(parentControl);
                    if (cuPage != null) int.TryParse(cuPage.Request.QueryString["objParentId"], out objParentId);
                }
            }
            return objParentId;
        }
        /// <summary>
        /// Same lookup again, using ObjId and the page_id query value.
        /// </summary>
        public static int GetObjIdFromParent(Control parentControl)
        {
            var objId = 0;

            if (parentControl != null)
            {
                if (parentControl is BaseUserControl)
                {
                    var parentUserCtrl = GetBaseUserControlParent(parentControl);
                    objId = parentUserCtrl != null ? parentUserCtrl.ObjId : 0;
                }
                else
                {
                    var cuPage = GetCuPage(parentControl);
                    if (cuPage != null) int.TryParse(cuPage.Request.QueryString["page_id"], out objId);
                }
            }
            return objId;
        }

        /// <summary>
        /// Null or whitespace-only values become SpanEmptyTag. Any other value is returned
        /// untrimmed, e.g. " a " stays " a ".
        /// </summary>
        public static string DataBinder(object val)
        {
            if (val == null) return SpanEmptyTag;
            var str = val.ToString().Trim();
            return string.IsNullOrEmpty(str) ? SpanEmptyTag : val.ToString();
        }
        /// <summary>
        /// The formatted result passes through the object overload, so a null date with a null
        /// defaultString renders as SpanEmptyTag.
        /// </summary>
        public static string DataBinder(DateTime? val, string format, string defaultString = null)
        {
            var str = ToString(val, format, defaultString);
            return DataBinder(str);
        }
        /// <summary>
        /// An empty list, or a null list with a null default, ends up as SpanEmptyTag. Other text
        /// is already encoded by ToString and passes through unchanged.
        /// </summary>
        public static string DataBinder(IEnumerable<string> sourceList, string sortDirection, string separator, int maxItem = 0, string defaultString = null)
        {
            var str = ToString(sourceList, sortDirection, separator, maxItem, defaultString);
            return DataBinder(str);
        }
        public static string DataBinder(IEnumerable<Contact> sourceList, string sortDirection, string separator, int maxItem = 0, string defaultString = null)
        {
            var str = ToString(sourceList, sortDirection, separator, maxItem, defaultString);
            return DataBinder(str);
        }
        /// <summary>
        /// Removes every "CoFi_" from the key and appends the language id, e.g. ("CoFi_Title", 2)
        /// gives "Title-2".
        /// </summary>
        public static string DefaultLabel(string key, int languageId)
        {
            return string.Format("{0}-{1}", key.Replace("CoFi_", ""), languageId);
        }
        /// <summary>
        /// Scheme and host of the current request, without port or application path.
        /// </summary>
        private static string GetRootUrl()
        {
            return string.Format("{0}{1}", HttpContext.Current.Request.IsSecureConnection ? "https://" : "http://", HttpContext.Current.Request.Url.Host);
        }
        public static List<int> LoadContentPageList(int objId, int clientId, int objClassID)
        {
            var service = new Service();
            return service.LoadContentPageList(objId, clientId, objClassID);
        }
        /// <summary>
        /// When neither date is given, the window covers the current month padded by six days on
        /// each side. In a 30-day month it runs from six days before day 1 to six days after day
        /// 30. If only one date is given, the other stays null.
        /// </summary>
        public static string LoadEventContents(int clientId, int objId, int languageId, int pageSize, string sortBy, DateTime? dateAppointmentFrom, DateTime? dateAppointmentTo)
        {
            var service = new Service();
            var dtAppFrom = dateAppointmentFrom;
            var dtAppTo = dateAppointmentTo;

            if (!dtAppFrom.HasValue && !dtAppTo.HasValue)
            {
                var currentDate = DateTime.Now;
                var firstDayOfMonth = new DateTime(currentDate.Year, currentDate.Month, 1);
                var lastDayOfMonth = firstDayOfMonth.AddMonths(1).AddDays(-1);
                dtAppFrom = firstDayOfMonth.AddDays(-6);
                dtAppTo = lastDayOfMonth.AddDays(6);
            }
            // The request uses fixed values here: language 0, the first page, 150 items and
            // contact 0.
            var commands = new GetContentListCommand()
            {
                ContentListId = objId,
                LangId = 0,
                PageIndex = 0,
                PageSize = 150,
                ItemTag = "li",
                SortBy = sortBy,
                ContactId = 0,
                DateAppointmentFrom = dtAppFrom,
                DateAppointmentTo = dtAppTo,
                CheckFlashNews = false
            };

            var searchedList = service.GetList(commands);
            var appRoot = GetRootUrl();
            // Each result is rendered through GetItemContent, which makes one HTTP request per
            // item. Items whose fetch fails carry empty Content.
            var detail = searchedList.Select(p => new EventContentDto()
            {
                Content = GetItemContent(new Obj(p.fk_UNDA_Data_Obj_id_Page), appRoot),
                Date_AppointmentFrom = p.Date_AppointmentFrom,
                Date_AppointmentTo = p.Date_AppointmentTo,
                Date_Content = p.Date_Content,
                fk_UNDA_Data_Obj_id = p.fk_UNDA_Data_Obj_id_Page
            }).ToList();

            // An empty result is returned as the literal JSON array "[]".
            if (detail.Count == 0) return "[]";
            return JsonConvert.SerializeObject(detail);
        }
        /// <summary>
        /// Unlike the event list, this request uses the languageId and pageSize arguments and sets
        /// CheckFlashNews.
        /// </summary>
        public static string LoadFlashNewsContents(int clientId, int objId, int languageId, int pageSize, string sortBy)
        {
            var service = new Service();
            var commands = new GetContentListCommand()
            {
                ContentListId = objId,
                LangId = languageId,
                PageIndex = 0,
                PageSize = pageSize,
                ItemTag = "li",
                SortBy = sortBy,
                ContactId = 0,
                DateAppointmentFrom = null,
                DateAppointmentTo = null,
                CheckFlashNews = true
            };
            var searchedList = service.GetList(commands);
            var appRoot = GetRootUrl();
            var detail = searchedList.Select(p => new PublishPageDto()
            {
                Content = GetItemContent(new Obj(p.fk_UNDA_Data_Obj_id_Page), appRoot),
                PageObjId = p.fk_UNDA_Data_Obj_id_Page,
                ToView = p.ToView,
                ToConfirm = p.ToConfirm
            }).ToList();

            if (detail.Count == 0) return "[]";
            return JsonConvert.SerializeObject(detail);
        }
        /// <summary>
        /// Builds an li element that wraps the HTML of a detail page's sub-page. The sub-page at
        /// index 1 of Pages is fetched through its preview URL, while data-link points to the
        /// detail page's own preview URL. Nothing is returned when the page has no sub-pages or
        /// when the sub-page template doesn't contain "page_onlyContent.aspx" after its first
        /// character. Nothing is returned either when the download is empty or when any exception
        /// occurs, since the catch swallows it.
        /// </summary>
        public static string GetItemContent(Obj detailPage, string appRoot, string cssClass = null)
        {
            var strHtmlNews = new StringBuilder();
            var strCssClass = string.IsNullOrEmpty(cssClass) ? "" : cssClass;
            if (detailPage.Pages.Count > 0)
            {
                var onlyContentPage = detailPage.Pages[1];
                var urlNoLinkedTo = string.Format("{0}{1}?page_id={2}&Lang={3}&Preview=true&new=true", appRoot, onlyContentPage.Properties["Template"].Value, onlyContentPage.Id, onlyContentPage.LanguageCode);
                var urlLinkedTo = string.Format("{0}{1}?page_id={2}&Lang={3}&Preview=true&new=true", appRoot, detailPage.Properties["Template"].Value, detailPage.Id, detailPage.LanguageCode);

                if (onlyContentPage.Properties["Template"].Value.IndexOf("page_onlyContent.aspx", StringComparison.CurrentCultureIgnoreCase) > 0)
                {
                    try
                    {
                        var web = new WebClient();
                        web.Encoding = Encoding.UTF8;
                        var html = web.DownloadString(urlNoLinkedTo);
                        if (!string.IsNullOrEmpty(html))
                        {
                            // The format arguments are tag, link, object id and extra CSS class,
                            // so an empty class leaves "highlight " with a trailing space.
                            strHtmlNews.AppendLine(string.Format("<{0} class=\"highlight {3}\" data-link=\"{1}\" data-obj-id=\"{2}\">", "li", urlLinkedTo, detailPage.Id, strCssClass));
                            strHtmlNews.AppendLine(html);
                            strHtmlNews.AppendLine(string.Format("</li>"));
                        }
                    }
                    catch { }
                }
            }
            return strHtmlNews.ToString();
        }
        /// <summary>
        /// Returns an empty set without calling the service when no ids are selected. Otherwise it
        /// loads every field value of the content list and every property field for the language.
        /// For each selected id it appends the values whose FieldKey matches that field's key. Ids
        /// with no property field are skipped, a repeated id adds its values again, and the result
        /// follows the order of the ids.
        /// </summary>
        public static FieldValueProperties GetFieldValueProperties(int contentListId, int language, List<int> selectedContentPropIds)
        {
            var service = new Service();
            var selectedPropertiesSource = new List<FieldValue>();
            if (selectedContentPropIds != null && selectedContentPropIds.Count > 0)
            {
                var propSourceAll = service.GetListFieldValues(contentListId, 0, language);
                var propertyFieldDtos = service.GetAllPropertyFields(language);

                selectedContentPropIds.ForEach(id =>
                {
                    var propField = propertyFieldDtos.FirstOrDefault(dto => dto.Id == id);
                    if (propField != null)
                    {
                        var propSource = propSourceAll.Where(s => s.FieldKey == propField.FieldKey);
                        selectedPropertiesSource.AddRange(propSource);
                    }
                });
            }
            return new FieldValueProperties(selectedPropertiesSource);
        }
    }
}
