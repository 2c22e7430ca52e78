/*
 * Renders a plain div around its children and binds the documents for DownloadTypeId and
 * LanguageCode to a child repeater with id BindDocuments. Render reloads the list each time, and
 * the Documents property loads it lazily when it is read before any render.
 */
using System.Collections.Generic;

namespace Renmenex.ProductControls
{
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    using Renmenex.ContentUpdate;
    using Renmenex.ProductManagement.Core;
    using Renmenex.ProductManagement.Core.DAL;

    [ToolboxData("<{0}:CUProductDownload runat=server></{0}:CUProductDownload>")]
    public class CUProductDownload : Panel
    {
        private bool IsDebug = true;
        public int ContainerId = 0;
        public Container containerObj;

        private readonly ProductDataPool _pool = new ProductDataPool();
        public int LanguageCode { get; set; }

        public bool Preview { get; set; }

        public int DownloadTypeId { get; set; }

        /// <summary>
        /// Loads only on first read; after Render it returns the list Render just loaded, without
        /// another call to the pool.
        /// </summary>
        private List<ProductDocument> _documents; public List<ProductDocument> Documents { get { if (this._documents == null) this.LoadData(); return this._documents; } }

        protected override void Render(HtmlTextWriter writer)
        {
            this.LoadData();

            writer.WriteBeginTag("div");
            writer.Write(HtmlTextWriter.TagRightChar);
            this.RenderChildren(writer);
            writer.WriteEndTag("div");
        }

        /// <summary>
        /// The repeater is bound before base rendering, so its output holds the documents loaded in
        /// this Render.
        /// </summary>
        protected override void RenderChildren(HtmlTextWriter writer)
        {
            var documents = this.FindControl("BindDocuments") as Repeater;
            if (documents != null)
            {
                documents.DataSource = this.Documents;
                documents.DataBind();
            }
            
            base.RenderChildren(writer);
        }

        /// <summary>
        /// Replaces the cached list on every call.
        /// </summary>
        private void LoadData()
        {
            // get all Data.
            this._documents = this._pool.LoadDocumentByDownloadType(this.DownloadTypeId, this.LanguageCode);
        }
    }
}
