/*
 * Renders a product listing panel for one content container. It loads the container's categories
 * and product ids, then loads each product. It binds these into child repeaters with ids
 * BindCategories and BindProducts, alongside optional product-type and brand filter dropdowns and
 * a Literal holding the lowercased parent page names. Render drives everything in a fixed order:
 * the load steps fill the private lists and the containerObj field that the binding steps then
 * read. Product items are filtered and filled in the ItemDataBound handler, which copies product
 * properties into Literals by reflection.
 */
namespace Renmenex.ProductControls
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    using Renmenex.ContentUpdate;
    using Renmenex.Helper;
    using Renmenex.ProductManagement.Core;
    using Product = Renmenex.ProductManagement.Core.Product;
    using ProductCategory = Renmenex.ProductManagement.Core.ProductCategory;
    using Renmenex.ProductManagement.Core.DAL;
    
    [ToolboxData("<{0}:CUProductCategory runat=server></{0}:CUProductCategory>")]
    public class CUProductCategory : Panel
    {

        #region Fields
        #region Data

        /// <summary>
        /// Category ids for ContainerId in LanguageCode, filled by LoadProducts and used only to
        /// fetch Categories.
        /// </summary>
        private List<int> CategoriesId;
        /// <summary>
        /// Bound to the BindCategories repeater; when this list is empty, Render emits only an
        /// empty div.
        /// </summary>
        private List<ProductCategory> Categories;
        /// <summary>
        /// Products in the order the pool's overview returns, with ids that load as null left out;
        /// bound to the BindProducts repeater.
        /// </summary>
        private List<Product> products;
        #endregion
        #region config from content update
        private bool IsDebug = true;
        public int ContainerId = 0;
        /// <summary>
        /// Replaced in LoadProducts by the container's web id when that id is non-zero, and written
        /// into the output as an HTML comment.
        /// </summary>
        public int WebId;
        /// <summary>
        /// Built at the start of Render from ContainerId; LoadDropdownData and LoadPagesAsCssClass
        /// read it, so they must run after that step.
        /// </summary>
        public Container containerObj;

        private readonly ProductDataPool _pool = new ProductDataPool();
        public int LanguageCode { get; set; }
        /// <summary>
        /// Also set to true by a preview=true query string in Render; it is passed to each detail
        /// page and changes how the parent page id is appended to links.
        /// </summary>
        public bool Preview { get; set; }
        /// <summary>
        /// Passed to the pool when each product is loaded; a null value is turned into an empty
        /// string first.
        /// </summary>
        public string DetailPageType { get; set; }
        /// <summary>
        /// Rebuilt from scratch on every Render by LoadPagesAsCssClass.
        /// </summary>
        public string ParentPagesAsClass { get; set; }
        #endregion

        #endregion

        /// <summary>
        /// The load steps run before any binding because BindCategories and RenderChildren read
        /// Categories and products; WebId is written after LoadProducts so that it reflects the
        /// container's web.
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            containerObj = new Container(this.ContainerId);
            if (this.Context.Request.QueryString["preview"] == "true") Preview = true;
            LoadProducts();
            LoadDropdownData();
            LoadPagesAsCssClass();
            writer.Write("<!-- WebId: " + WebId + "-->");
            this.BindCategories();
            writer.WriteBeginTag("div");
            // The data-detail attribute is written with an empty value.
            writer.WriteAttribute("data-detail", "");
            if (!string.IsNullOrEmpty(this.CssClass))
                writer.WriteAttribute("class", this.CssClass);
            writer.Write(HtmlTextWriter.TagRightChar);
            // With no categories the wrapper is closed without rendering children, so the products
            // repeater is never bound.
            if (Categories.Count <= 0) { writer.WriteEndTag("div"); return; }

            this.RenderChildren(writer);
            writer.WriteEndTag("div");
        }
        
        private void BindCategories()
        {
            var categories = this.FindControl("BindCategories") as Repeater;
            if (categories != null)
            {
                categories.DataSource = this.Categories;
                categories.DataBind();
            }
        }
        
        /// <summary>
        /// Binding happens here, just before the children render, so the ItemDataBound handler
        /// fills each product item from the current products list.
        /// </summary>
        protected override void RenderChildren(HtmlTextWriter writer)
        {
            var products = this.FindControl("BindProducts") as Repeater;
            if (products != null)
            {
                products.ItemDataBound += this.RptProductItemDataBound;
                products.DataSource = this.products;
                products.DataBind();
            }

            base.RenderChildren(writer);
        }

        /// <summary>
        /// Example: parent pages named About-Us and Products give "AboutUs Products ", which is
        /// written to the Literal as "aboutus products". The names are gathered only when that
        /// Literal exists.
        /// </summary>
        private void LoadPagesAsCssClass()
        {
            this.ParentPagesAsClass = "";
			
            var parentPagesLiteral = this.FindControl("BindParentPagesAsClass") as Literal;
            if (parentPagesLiteral != null)
            {
                var parentPages = this.containerObj.GetParentObjects((int)CUClass.Page);
                foreach (Obj row in parentPages)
                    this.ParentPagesAsClass += row.ObjName.Replace("-", "") + " ";
                parentPagesLiteral.Text = (this.ParentPagesAsClass.ToLower()).TrimEnd(' ');
            }
        }
		
        /// <summary>
        /// Fills Categories and products and may replace WebId; the ordering comes from the first
        /// ProductList child of the container, if there is one.
        /// </summary>
        protected void LoadProducts()
        {
            this.CategoriesId = this._pool.GetCategoriesID(this.ContainerId, this.LanguageCode);

            this.Categories = this._pool.GetCategories(this.CategoriesId, this.LanguageCode);

            var orderedResult = false;
            var orderCol = "";
            var orderAsc = true;
            var orderDefinitionList = "";
            var limitResult = 0;
            var productContainerObj = new Obj { LanguageCode = this.LanguageCode };
            productContainerObj.Load(this.ContainerId);

            // limitResult holds the container's web id, not a count; it is passed to the pool as
            // the web filter for the overview and for each product.
            limitResult = productContainerObj.Web.Id;
            if (limitResult != 0)
                this.WebId = limitResult;

            Obj productContainerWebSettingObj = null;
            // Only the first ProductList child is used as the settings object; with none, default
            // ordering is kept.
            var containerChildObj = productContainerObj.GetChildObjects((int)CUClass.ProductList); // product website settings
            if (containerChildObj.Count > 0) foreach (Obj row in containerChildObj){ productContainerWebSettingObj = row; break;}
            if (productContainerWebSettingObj != null) {
                // Position ordering is switched on only by "true" in any case, or by "1".
                if (!string.IsNullOrEmpty(productContainerWebSettingObj.Properties["AllowPositionSetting"].Value)) {
                    if (productContainerWebSettingObj.Properties["AllowPositionSetting"].Value.ToLower() == "true" || productContainerWebSettingObj.Properties["AllowPositionSetting"].Value.ToLower() == "1") orderedResult = true;
                }

                if (!string.IsNullOrEmpty(productContainerWebSettingObj.Properties["SortDefinition"].Value))
                {
                    orderDefinitionList = productContainerWebSettingObj.Properties["SortDefinition"].Value;
                }
                // Example: SortDefinition "Name DESC" gives orderAsc false and orderCol "name";
                // "price asc" gives true and "price". An empty definition keeps ascending order
                // with an empty column.
                orderAsc = orderDefinitionList.IndexOf(" desc", StringComparison.OrdinalIgnoreCase) <= 0;
                orderCol = orderDefinitionList.ToLower().Replace(" asc", "").Replace(" desc", "");


            }
			
            // The pool returns product ids only; each one is loaded in that order below.
            var productIdsToLoad = this._pool.GetWebProductOverview(limitResult, this.ContainerId, this.LanguageCode, orderAsc, orderCol, orderedResult);
            this.products = new List<Product>();
            if (string.IsNullOrEmpty(DetailPageType)) DetailPageType = "";
            foreach (var productId in productIdsToLoad)
            {
                var prod = this._pool.GetProduct(productId, this.LanguageCode, false, true, false, true, false, false, limitResult, DetailPageType); // load: product name, image, featured image, value specification, detail page
                // Ids the pool cannot resolve are dropped rather than added as null.
                if (prod != null) this.products.Add(prod);
            }
        }

        /// <summary>
        /// Each filter dropdown is bound only when its container flag is on, the control exists and
        /// the parent category setting parses to a non-zero id; a flag that is off hides the
        /// control instead. The product-type flag is lowercased before comparison but the brand
        /// flag is not, so the brand flag matches only exactly "1" or "true".
        /// </summary>
        protected void LoadDropdownData()
        {
            // Both filter fields must exist on the container, or this property access
            // throws.
            var producttypeFilterEnable = this.containerObj.Fields["showproducttypefilter"].Properties["Value"].Value.ToLower();
            var brandFilterEnable = this.containerObj.Fields["showproductbrandfilter"].Properties["Value"].Value;

            int numberOfDropdownListHide = 0;

            var productTypeDropdown = this.FindControl("BindProductType") as HtmlSelect;
            if (producttypeFilterEnable == "1" || producttypeFilterEnable == "true")
            {
                if (productTypeDropdown != null)
                {
                    // If the setting is missing or not a number, productType stays 0 and the
                    // dropdown stays visible but unbound.
                    var parentProductType = SettingHelper.GetSetting("PROD", "ProductType_Category_Id");
                    int productType = 0;
                    int.TryParse(parentProductType, out productType);
                    if (productType != 0)
                    {
                        var subcategoriesliststringquery = this._pool.GetSubCategories(productType, this.LanguageCode, this.ContainerId, 5, true);
                        // Product types are the checked subcategories at level 2 or deeper.
                        var subcategoriesliststring = from t in subcategoriesliststringquery where t.Level >= 2 && t.Checked select new { ID = t.Id, Name = t.Name };
                        // Distinct on the anonymous type compares ID and Name together, so
                        // repeated pairs collapse; the items are then sorted by name.
                        productTypeDropdown.DataSource = subcategoriesliststring.Distinct().OrderBy(t => t.Name);
                        productTypeDropdown.DataTextField = "Name";
                        productTypeDropdown.DataValueField = "ID";
                        productTypeDropdown.DataBind();
                        productTypeDropdown.Attributes.Add("onchange", "renmenexProduct.changeSelect(this, 'producttype')");

                        // A defaultText attribute in the markup becomes the first option with an
                        // empty value; it is inserted after DataBind so binding does not replace
                        // it.
                        if (productTypeDropdown.Attributes["defaultText"] != null)
                            productTypeDropdown.Items.Insert(0, new ListItem(Utility.EditorReplaceUmlaut(productTypeDropdown.Attributes["defaultText"], true), ""));
                    }
                }
            }
            else
            {
                if (productTypeDropdown != null)
                {
                    productTypeDropdown.Visible = false;
                    // Only dropdowns that exist in the markup are counted when hidden.
                    numberOfDropdownListHide++;
                }
            }

            var brandDropdown = this.FindControl("BindProductBrand") as HtmlSelect;
            if (brandFilterEnable == "1" || brandFilterEnable == "true")
            {
                if (brandDropdown != null)
                {
                    var parentBrand = SettingHelper.GetSetting("PROD", "Brand_Category_id");
                    int brandCat = 0;
                    int.TryParse(parentBrand, out brandCat);
                    if (brandCat != 0)
                    {
                        var subcategoriesliststringquery = this._pool.GetSubCategories(brandCat, this.LanguageCode, this.ContainerId, 5, true);

                        // Brands are level-1 subcategories; if none is checked, every level-1
                        // subcategory is offered instead.
                        var subcategoriesliststring = from t in subcategoriesliststringquery where t.Level == 1 && t.Checked select new { ID = t.Id, Name = t.Name };
                        if (!subcategoriesliststring.Any())
                        {
                            subcategoriesliststring = from t in subcategoriesliststringquery where t.Level == 1 select new { ID = t.Id, Name = t.Name };
                        }
                        brandDropdown.DataSource = subcategoriesliststring.Distinct().OrderBy(t => t.Name);
                        brandDropdown.DataTextField = "Name";
                        brandDropdown.DataValueField = "ID";
                        brandDropdown.DataBind();
                        brandDropdown.Attributes.Add("onchange", "renmenexProduct.changeSelect(this, 'productbrand')");

                        if (brandDropdown.Attributes["defaultText"] != null)
                            brandDropdown.Items.Insert(0, new ListItem(Utility.EditorReplaceUmlaut(brandDropdown.Attributes["defaultText"], true), ""));
                    }
                }
            }
            else
            {
                if (brandDropdown != null)
                {
                    brandDropdown.Visible = false;
                    numberOfDropdownListHide++;
                }
            }
            // hide the filter panel
            if(numberOfDropdownListHide == 2)
            {
                // The filter panel is hidden only when both dropdowns exist and both flags are
                // off; a single hidden dropdown leaves the panel shown.
                var filterPanel = this.FindControl("BindFilterPanel") as HtmlControl;
                if(filterPanel != null) filterPanel.Visible = false;
            }

        }

        /// <summary>
        /// Header, footer and separator items are skipped. A product is hidden when it is not
        /// visible or has no detail page; otherwise its link, the specification chosen by setting
        /// and the text literals are filled.
        /// </summary>
        private void RptProductItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType != ListItemType.AlternatingItem && e.Item.ItemType != ListItemType.Item) return;
            var data = e.Item.DataItem as Product;
            if (data == null) return;
            if (!data.IsVisible)
            {
                e.Item.Visible = false; return;
            }
            // bind product infos: product name, image, featured image, detailpage link, product specification 1 and 2 and then extend the settings : like data-set to bind data-attributes.

            if (data.DetailPage != null)
            {
                // Preview is pushed to the detail page before its Link is read.
                data.DetailPage.Preview = this.Preview;
                var hyperLinkDetailPage = e.Item.FindControl("BindDetailPageLink") as HtmlAnchor;
                if (hyperLinkDetailPage != null)
                {
                    // Outside preview, the current page_id is appended as a parentPageId parameter
                    // only when it is present; in preview it is appended with "&" instead of "?".
                    hyperLinkDetailPage.HRef = data.DetailPage.Link;
                    // need the parent page link.
                    if (!this.Preview && this.Page.Request.QueryString["page_id"] != null) hyperLinkDetailPage.HRef += "?parentPageId=" + HttpUtility.UrlEncode(this.Page.Request.QueryString["page_id"]);  else if (this.Preview) hyperLinkDetailPage.HRef += "&parentPageId=" + HttpUtility.UrlEncode(this.Page.Request.QueryString["page_id"]);
                }
                
                // The specification is matched by comparing its id as text with the setting value;
                // when none matches, the specification Literals keep their template text.
                var specificationIdToDisplay = SettingHelper.GetSetting("PROD", "Display_Specification_id");
                var xSpecification = data.Specifications.Where(s => s.Id.ToString() == specificationIdToDisplay).FirstOrDefault();
                if (xSpecification != null)
                {
                    var xSpecificationData = e.Item.FindControl("BindXSpecification") as Literal;
                    if (xSpecificationData != null) xSpecificationData.Text = xSpecification.Value;
                    xSpecificationData = e.Item.FindControl("BindXSpecificationName") as Literal;
                    if (xSpecificationData != null) xSpecificationData.Text = xSpecification.Name;
                }
                // Each entry's Key is used as a Literal id inside the item and its Value as the
                // Product property name to copy.
                foreach (var kv in Common.textControlToBind) this.BindTextData(e.Item, data, kv.Key, kv.Value);
            }
            else e.Item.Visible = false;
        }

        /// <summary>
        /// Reads propertyName by reflection and writes its trimmed string form. A missing property
        /// or a null value throws inside the try and is ignored, which leaves the Literal
        /// unchanged.
        /// </summary>
        private void BindTextData(RepeaterItem item, Product prod, string controlName, string propertyName)
        {
            var control = item.FindControl(controlName) as Literal;
            if (control != null)
            {
                try
                {
                    var propertyValue = prod.GetType().GetProperty(propertyName).GetValue(prod, null).ToString().Trim();
                    control.Text = propertyValue;
                }
                catch { }
            }
        }
    }

}
