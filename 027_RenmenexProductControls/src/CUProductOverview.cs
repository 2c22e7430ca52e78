/*
 * Renders the sub-pages of CUPage through a child repeater with id BindPages, with each page's
 * product available to templates by page id. Render first fetches a page-to-product id map from
 * the pool and builds a Page for each entry in the map's order. It then loads each distinct
 * non-zero product once. GetProductByPageId reads those dictionaries, so it gives results only
 * after Render has filled them. No wrapper element is written.
 */
namespace Renmenex.ProductControls
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    using Renmenex.ContentUpdate;
    using Renmenex.ProductManagement.Core;
    using Product = Renmenex.ProductManagement.Core.Product;
    using Renmenex.ProductManagement.Core.DAL;

    using Page = Renmenex.ContentUpdate.Page;

    [ToolboxData("<{0}:CUProductOverview runat=server></{0}:CUProductOverview>")]
    public class CUProductOverview : Panel
    {
        public int ContainerId = 0;
        public int WebId;
        public int CUpageId;
        public Container containerObj;

        private readonly ProductDataPool _pool = new ProductDataPool();
        public Page CUPage;
        public int LanguageCode;

        public List<Page> Pages;
        /// <summary>
        /// Key is a sub-page id and value a product id; entries whose value is 0 get no product
        /// loaded.
        /// </summary>
        public Dictionary<int, int> PageProductPair;

        public Dictionary<int, Product> Products;


        /// <summary>
        /// Returns null when the page is not in the map or its product was not loaded, for example
        /// when its product id is 0.
        /// </summary>
        public Product GetProductByPageId(int pageId)
        {
            if (this.PageProductPair.ContainsKey(pageId))
            {
                var productId = this.PageProductPair[pageId];
                if (this.Products.ContainsKey(productId))
                {
                    return this.Products[productId];
                }
            }
            return null;
        }

        protected override void Render(HtmlTextWriter writer)
        {
            this.PageProductPair = this._pool.ProductSubPagesId(this.CUPage.Id);
            this.Pages = this.PageProductPair.Select(pair => new Page(pair.Key){ LanguageCode = this.LanguageCode, Preview = this.CUPage.Preview}).ToList();

            this.Products = new Dictionary<int, Product>();
            foreach (var kvp in this.PageProductPair.Where(kvp => kvp.Value != 0))
            {
                var prod = this._pool.GetProduct(kvp.Value, this.LanguageCode, false, true, false, true, false, false, 0, "");
                // Pages that share a product reuse one entry; a null product from the pool is
                // still stored.
                if (!this.Products.ContainsKey(kvp.Value)) this.Products.Add(kvp.Value, prod);
            }

            this.BindPages();

            this.RenderChildren(writer);
        }

        private void BindPages()
        {
            var pages = this.FindControl("BindPages") as Repeater;
            if (pages!= null)
            {
                pages.DataSource = this.Pages;
                pages.DataBind();
            }
        }

        protected override void RenderChildren(HtmlTextWriter writer)
        {
            base.RenderChildren(writer);
        }
    }
}
