/*
 * A panel that, after its own normal output, writes a placeholder div describing a related content
 * list for client-side loading. In preview mode it writes only a short text. Otherwise
 * LoadPropertySetting first overrides PageSize, SortBy and FilterBy from the object's content
 * settings. The div then carries those values as data attributes, together with ObjId and ItemTag.
 */
using System;
using System.Text;
using System.Web.UI;
using System.Web.UI.WebControls;


namespace Renmenex.ContentProperty.Controls
{
    public class CUFlexibleContentList : Panel
    {
        #region Properties

        public int ObjId;
        public Renmenex.ContentUpdate.Obj Obj;
        public bool Preview { get; set; }
        public int LanguageCode { get; set; }
        public string FilterBy { get; set; }
        public string SortBy { get; set; }
        public string ItemTag { get; set; }
        public string PageSize { get; set; }

        #endregion

        #region Render Method

        protected override void Render(HtmlTextWriter writer)
        {
            // Base rendering comes first, so the placeholder markup follows the panel's own tag
            // and children.
            base.Render(writer);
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
                return string.Format("<div>preview: {0} related list</div>", ObjId);
            }
            else
            {
                LoadPropertySetting();
                var sb = new StringBuilder();
                
                // ObjId fills both data-id and the element id, so an ObjId of 42 gives id
                // "relatedList_42".
                sb.AppendFormat("<div data-id=\"{0}\" data-type=\"related\" data-filter-by=\"{1}\" data-sort-by=\"{2}\" data-item-tag=\"{3}\" data-page-size=\"{4}\" runat=\"server\" id=\"relatedList_{0}\" visible=\"false\"></div>\r\n", ObjId, FilterBy, SortBy, ItemTag, PageSize);
                sb.AppendFormat("<asp:Literal id=\"display_releated_{0}\" runat=\"server\" />", ObjId);

                return sb.ToString();
            }
        }
        #endregion

        #region Method

        /// <summary>
        /// Returns an HTML comment describing the outcome instead of throwing. A null selection
        /// definition or null settings leave the properties unchanged, and any exception becomes a
        /// comment holding its message.
        /// </summary>
        private string LoadPropertySetting()
        {
            try
            {
                var obj = new Renmenex.ContentUpdate.Obj(ObjId);

                if (obj.ContentPropertiesSelectionDef == null)
                {
                    return "<!--ContentPropertiesSelectionDef is NULL: " + obj.Id + "-->";
                }


                if (obj.ContentPropertiesSelectionDef.ContentSettings == null)
                {
                    return "<!--ContentSettings is NULL: " + obj.ContentPropertiesSelectionDef.Id + "-->";
                }

                var contentSettings = obj.ContentPropertiesSelectionDef.ContentSettings;
                // Only non-empty settings overwrite, so values set in markup survive when a
                // setting is blank.
                if (!string.IsNullOrEmpty(contentSettings["CoFi_Settings_PageSize"])) PageSize = contentSettings["CoFi_Settings_PageSize"];
                if (!string.IsNullOrEmpty(contentSettings["CoFi_Settings_SortBy"])) SortBy = contentSettings["CoFi_Settings_SortBy"];
                if (!string.IsNullOrEmpty(contentSettings["CoFi_Settings_Filter"])) FilterBy = contentSettings["CoFi_Settings_Filter"];
                return string.Format("<!--PageSize:{0},SortBy:{1}-->", PageSize, SortBy);
            }
            catch (Exception ex)
            {
                return string.Format("<!--{0}-->", ex.Message);
            }
        }
        #endregion
    }
}
