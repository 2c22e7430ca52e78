/*
 * A panel that renders a page content list, either directly on the server in preview or as a
 * placeholder div for later loading. Outside preview, LoadPropertySetting overrides PageSize and
 * SortBy from the object's content settings, and its diagnostic comment is written after the div.
 * In preview, RenderPreview queries the render service for the first page and writes each item's
 * markup. GetPageSize and GetSortBy choose a setting first, then a control property, then a fixed
 * default.
 */
using System;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web;

namespace Renmenex.ContentProperty.Controls
{
    public class CUPageContentList : Panel
    {
        #region Properties
        public int ObjId;
        public Renmenex.ContentUpdate.Obj Obj;
        /// <summary>
        /// Default item tag, written into the placeholder div's data-item-tag.
        /// </summary>
        private string _ItemTag = "li";
        public bool Preview { get; set; }
        public int LanguageCode { get; set; }
        public string ItemTag { get { return _ItemTag; } set { _ItemTag = value; } }
        public string Appointment { get; set; }
        public string SortBy { get; set; }
        public string PageSize { get; set; }
        public string Css { get; set; }
        public DateTime? DateAppointmentFrom { get; set; }
        public DateTime? DateAppointmentTo { get; set; }
        #endregion

        #region Render Method

        protected override void Render(HtmlTextWriter writer)
        {
            // base.Render is not called, so the panel's own tag and child controls are not
            // written; only the built string is.
            writer.Write(BuildControl());
        }

        #endregion

        #region Build Content List With Preview Method 
        /// <summary>
        /// Build a content list
        /// </summary>
        private string BuildControl()
        {

            if (Preview)
            { 
             return RenderPreview();
            }
            else
            {
                string logService = LoadPropertySetting();
                var sb = new StringBuilder();

                sb.AppendFormat("<div data-id=\"{0}\" data-item-tag=\"{1}\" data-sort-by=\"{2}\" data-page-size=\"{3}\" runat=\"server\" id=\"contentList_{0}\" visible=\"false\" data-css-class=\"{4}\" data-appointment=\"{5}\"></div>\r\n", ObjId, ItemTag, SortBy, PageSize, Css, Appointment);
                sb.AppendLine(logService);
                sb.AppendFormat("<asp:Literal id=\"display_{0}\" runat=\"server\" />", ObjId);

                return sb.ToString();
            }
        }
        #endregion

        #region Method

        /// <summary>
        /// Works like the related-list loader but without the filter. Blank settings leave markup
        /// values in place, and failures come back as an HTML comment.
        /// </summary>
        private string LoadPropertySetting() { 
     try
            {
                var obj = new Renmenex.ContentUpdate.Obj(ObjId);

                if (obj.ContentPropertiesSelectionDef == null)
                {
                    return "<!--ContentPropertiesSelectionDef is NULL: "+ obj.Id + "-->";
                }
                

                if (obj.ContentPropertiesSelectionDef.ContentSettings == null)
                {
                    return "<!--ContentSettings is NULL: " + obj.ContentPropertiesSelectionDef.Id + "-->";
                }

                var contentSettings = obj.ContentPropertiesSelectionDef.ContentSettings;
                if (!string.IsNullOrEmpty(contentSettings["CoFi_Settings_PageSize"])) PageSize = contentSettings["CoFi_Settings_PageSize"];
                if (!string.IsNullOrEmpty(contentSettings["CoFi_Settings_SortBy"])) SortBy = contentSettings["CoFi_Settings_SortBy"];
                return string.Format("<!--PageSize:{0},SortBy:{1}-->", PageSize, SortBy);
            }
            catch (Exception ex)
            {
                return string.Format("<!--{0}-->", ex.Message);
            }
        }

        /// <summary>
        /// The application root is the scheme plus the host, without port or path. The command asks
        /// for page index 0 with the literal item tag "li" and language 0, so ItemTag and
        /// LanguageCode do not reach it. Items whose markup comes back empty are skipped. The
        /// result is a log comment with the count, followed by the item markup.
        /// </summary>
        private string RenderPreview() {
            var sb = new System.Text.StringBuilder();
            var log = new System.Text.StringBuilder();
            var appRoot = string.Format("{0}{1}", HttpContext.Current.Request.IsSecureConnection ? "https://" : "http://", HttpContext.Current.Request.Url.Host);
            var obj = new Renmenex.ContentUpdate.Obj(ObjId);
            var pageSize = GetPageSize(obj.ContentPropertiesSelectionDef);
            var sortBy = GetSortBy(obj.ContentPropertiesSelectionDef);

            var service = new Renmenex.ContentProperty.Render.Service();
            var command = new Renmenex.ContentProperty.Render.Domain.GetContentListCommand()
            {
                ContentListId = ObjId,
                LangId = 0,
                PageIndex = 0,
                PageSize = pageSize,
                ItemTag = "li",
                SortBy = sortBy,
                ContactId = 0,
                DateAppointmentFrom = DateAppointmentFrom,
                DateAppointmentTo = DateAppointmentTo,
                CheckFlashNews = false,
            };

            var result = service.GetList(command);
            log.AppendLine("appRoot:" + appRoot + ", results: " + result.Count.ToString());
            foreach (var item in result)
            {
                var pageObj = new Renmenex.ContentUpdate.Obj(item.fk_UNDA_Data_Obj_id_Page);
                var content = Utility.GetItemContent(pageObj, appRoot, Css);
                if (!string.IsNullOrEmpty(content)) {
                    sb.AppendLine(content);
                }

            }
            return string.Format("<!--\r\nContentListLog: {0}\r\n-->\r\n{1}", log.ToString(), sb.ToString());
        }

        /// <summary>
        /// Precedence runs from the definition's setting, to the PageSize string, to 10. A setting
        /// of 0 with PageSize "25" gives 25. With PageSize "abc" the parse fails and leaves 0,
        /// which gives 10.
        /// </summary>
        private int GetPageSize(Renmenex.ContentUpdate.ContentPropertiesDto contentDef) { 
            int _pageSize= 0;
            if (contentDef !=null){
                _pageSize = contentDef.GetSettingPageSize(0);
            }
            if (_pageSize <= 0) int.TryParse(PageSize, out _pageSize);
            return _pageSize <= 0 ? 10 : _pageSize;
        }

        /// <summary>
        /// Falls back from the definition's sort setting to SortBy, and then to "Date" when both
        /// are empty.
        /// </summary>
        private string GetSortBy(Renmenex.ContentUpdate.ContentPropertiesDto contentDef)
        {
            string _sortBy  = "";
            if (contentDef != null)
            {
                _sortBy = contentDef.GetSettingSortBy("");
            }
            if (string.IsNullOrEmpty(_sortBy)) _sortBy = SortBy;
            return string.IsNullOrEmpty(_sortBy) ? "Date" : _sortBy;
        }
        #endregion
    }
}
