/*
 * A panel that always renders a list of new content on the server. The control's properties are
 * copied into a criteria object for the first page, and the render service returns the matching
 * items. Each item's page markup is appended after an HTML comment that holds the result count.
 */
using System;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web;

namespace Renmenex.ContentProperty.Controls
{
    public class CUPageNewContentList : Panel
    {
        #region Properties
        public int ObjId { get; set; }
        public int LanguageId { get; set; }
        public string ItemTag { get; set; }
        public string SortBy { get; set; }
       
        public int PageSize { get; set; }
        public bool IsTopView { get; set; }
        public int FromLastDay { get; set; }
        public bool HideViewed { get; set; }
        
        public DateTime? DateFrom { get; set; }
        public DateTime? DateTo { get; set; }
        #endregion

        #region Render Method

        protected override void Render(HtmlTextWriter writer)
        {
            // Replaces the panel's own rendering entirely, because base.Render is not called.
            writer.Write(BuildControl());
        }

        #endregion

        #region Build Content List New With Preview Method 
        /// <summary>
        /// Build a content list
        /// </summary>
        private string BuildControl()
        {
            return RenderPreview();
        }

        private string RenderPreview() {
            var sb = new System.Text.StringBuilder();
            var log = new System.Text.StringBuilder();
            // Scheme and host only; port and path are dropped.
            var appRoot = string.Format("{0}{1}", HttpContext.Current.Request.IsSecureConnection ? "https://" : "http://", HttpContext.Current.Request.Url.Host);
            var obj = new Renmenex.ContentUpdate.Obj(ObjId);

            var criteria = new Renmenex.ContentProperty.Render.Domain.NewContentCriteria
            {
                IsTopView = IsTopView,
                PageIndex = 0,
                PageSize = PageSize, 
                ContentListId = ObjId,
                LanguageId = LanguageId,
                SortBy = SortBy,
                FromLastDay = FromLastDay,
                HideViewed = HideViewed,
                DateFrom = DateFrom,
                DateTo = DateTo
            };
       
            var service = new Renmenex.ContentProperty.Render.Service();
            var result = service.GetNewContentList(criteria);
            log.AppendLine("appRoot:" + appRoot + ", results: " + result.Count.ToString());
            foreach (var item in result)
            {
                var pageObj = new Renmenex.ContentUpdate.Obj(item.fk_UNDA_Data_Obj_id_Page);
                // No CSS class is passed here, whereas CUPageContentList passes its Css property.
                var content = Utility.GetItemContent(pageObj, appRoot, null);
                
                if (!string.IsNullOrEmpty(content))
                {
                    sb.AppendLine(content);
                }

            }
            // The output is the log comment with the result count, followed by the markup of every
            // non-empty item.
            return string.Format("<!--\r\nContentListLog: {0}\r\n-->\r\n{1}", log.ToString(), sb.ToString());
        }


        #endregion
    }
}
