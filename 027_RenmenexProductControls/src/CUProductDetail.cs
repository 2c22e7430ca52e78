/*
 * Renders one product's detail block as a web forms Panel. If no Product was assigned, it loads
 * one through ProductDataPool and writes either a "Product not found" heading or the child
 * controls, wrapped in a div. Before the children render, Literal children are filled with product
 * text, and repeaters and custom controls are bound by fixed IDs or ID prefixes. Binding therefore
 * happens during rendering, so ProductId, LanguageCode, WebId and optionally Product must be set
 * before render. Preview can also be switched on from the query string, and it is passed on to
 * related products' detail pages.
 */
using System.Collections.Generic;
using System.Linq;
using System.Web.UI.WebControls;
using Renmenex.ContentUpdate;
using Renmenex.Helper;
using Renmenex.ProductManagement.Core;
using Product = Renmenex.ProductManagement.Core.Product;
using Renmenex.ProductManagement.Core.DAL;
using Renmenex.ProductManagement.Core.Models;
using Renmenex.ProductManagement.Core.Utils;
using System;
using System.Web.UI;
using System.Web.UI.HtmlControls;

namespace Renmenex.ProductControls
{
    public class CUProductDetail : Panel
    {
        /// <summary>
        /// Hard-coded to true, so every successful render writes an HTML comment with the product
        /// id, language code and name.
        /// </summary>
        private bool IsDebug = true;

        public int ProductId { get; set; }
        public int LanguageCode { get; set; }
        public bool Preview { get; set; }
        
        /// <summary>
        /// The caller may assign this through Product to skip loading, because Render calls
        /// LoadProduct only while it is null.
        /// </summary>
        private Product _product;
        public Product Product
        {
            get { return _product; }
            set { _product = value; }
        }
        /// <summary>
        /// Created by LoadProduct or lazily in BindRepeaters, then reused to load documents.
        /// </summary>
        private ProductDataPool _pool;
        public int WebId { get; set; }
        /// <summary>
        /// Always replaces _pool. With ProductId 0 it leaves _product as it was, which is null
        /// unless the caller set it.
        /// </summary>
        public void LoadProduct()
        {
            _pool = new ProductDataPool();

            if (ProductId != 0)
            {
                _product = _pool.GetProduct(ProductId, LanguageCode, true, true, true, false, true, true, WebId, true);
            }
        }

        protected override void Render(HtmlTextWriter writer)
        {
           
            // WriteBeginTag writes "<div" without the closing '>', so the attribute can follow.
            // Each branch below writes TagRightChar itself before its content.
            writer.WriteBeginTag("div");
            writer.WriteAttribute("data-detail", "");

            // ProductId 0 returns before any loading, query string check or child rendering.
            if (ProductId == 0)
            {
                writer.Write(HtmlTextWriter.TagRightChar);
                writer.Write(@"<h2>Product not found</h2>");
                writer.WriteEndTag("div");
                return;
            }

            // Only the exact value "true" turns Preview on. Nothing here turns it off, so a value
            // set by the caller survives.
            if (Context.Request.QueryString["preview"] == "true")
                Preview = true;

            if (Product == null)
            {
                LoadProduct();
            }

            // This second check catches a load that returned no product.
            if (Product == null)
            {
                // A placeholder with an empty CategoriesId list is stored so later readers of
                // Product get a non-null object. Children are not rendered on this path.
                _product = new Product()
                {
                    CategoriesId = new List<int>()
                };
                writer.Write(HtmlTextWriter.TagRightChar);
                writer.Write(@"<h2>Product not found</h2>");
                writer.WriteEndTag("div");
            }
            else
            {
                writer.Write(HtmlTextWriter.TagRightChar);
                if (IsDebug)
                {
                    writer.WriteComment(string.Format("Product ID: {0}, languageCode: {1}, name: {2}", _product.Id, _product.LanguageCode, _product.Name));
                }
                // Goes through the RenderChildren override below, so all binding runs first.
                this.RenderChildren(writer);
                writer.WriteEndTag("div");
            }
        }

        /// <summary>
        /// Text values are bound before repeaters, then the base renders the children. Both steps
        /// read Product, which Render guarantees is non-null on this path.
        /// </summary>
        protected override void RenderChildren(HtmlTextWriter writer)
        {
            BindTextValues();
            BindRepeaters();

            base.RenderChildren(writer);
        }

        /// <summary>
        /// Each section finds targets either by exact ID through FindControl or by ID prefix. With
        /// a prefix, several children share the same data; for example, BindImagesTop and
        /// BindImagesBottom both receive Product.Images.
        /// </summary>
        private void BindRepeaters()
        {
            // Document
            List<Control> documentControls = FindControlByPrefix("BindDocuments");
            foreach (var control in documentControls)
            {
                // A matching control is tested both as CUProductDocument and as Repeater. A
                // CUProductDocument gets documents loaded with its own Sorting and GroupByType,
                // and DataBind is not called on it here.
                var documentControl = control as CUProductDocument;
                if (documentControl != null)
                {
                    if (_pool == null) _pool = new ProductDataPool();
                    documentControl.DataSource = _pool.LoadDocumentWithSort(ProductId, Product.LanguageCode, documentControl.Sorting, documentControl.GroupByType);
                }

                var r = control as Repeater;
                if (r != null)
                {
                    // With zero documents the repeater is left unbound.
                    if (Product.Documents.Count > 0)
                    {
                        r.DataSource = Product.Documents;
                        r.DataBind();
                    }
                }
            }

            // Images
            List<Control> imageControls = FindControlByPrefix("BindImages");

            foreach (var control in imageControls)
            {
                var imageControl = control as Repeater;
                if (imageControl != null)
                {
                    // As with documents, an empty image list leaves the repeater unbound.
                    if (Product.Images.Count > 0)
                    {
                        imageControl.DataSource = Product.Images;
                        imageControl.DataBind();
                    }
                }
            }

            // Accessories
            Repeater repAccessories = FindControl("BindAccessories") as Repeater;
            if (repAccessories != null)
            {
                repAccessories.DataSource = Product.Accessories;
                // ProductItemDataBound hides accessory rows whose product has no detail page.
                repAccessories.ItemDataBound += new RepeaterItemEventHandler(ProductItemDataBound);
                repAccessories.DataBind();
            }

            //affiliation category
            Repeater affiliationDetail = FindControl("BindAffiliation") as Repeater;
            if (affiliationDetail != null)
            {
                affiliationDetail.DataSource = Product.Affiliations;
                affiliationDetail.ItemDataBound += new RepeaterItemEventHandler(ProductItemDataBound);
                affiliationDetail.DataBind();
            }

            // Product Package Relation
            List<Control> packageRelationControls = FindControlByPrefix("BindPackageRelation");
            foreach (var control in packageRelationControls)
            {
                var r = control as Repeater;
                if (r == null) continue;
                r.DataSource = Product.PackageRelations;
                r.DataBind();
            }

            // configuration
            List<Control> configControls = FindControlByPrefix("BindConfiguration");
            foreach (var control in configControls)
            {
                // product config control
                var c = control as CUProductConfiguration;
                // A configuration control is bound and skipped with continue, so it is not also
                // handled as a Repeater.
                if (c != null)
                {
                    c.DataSource = Product.Configurations;
                    c.DataBind();
                    continue;
                }
               

                // repeater
                var r = control as Repeater;
                if (r == null) continue;
                // The handler binds each row's nested "configValue" repeater to that
                // configuration's Details.
                r.ItemDataBound += new RepeaterItemEventHandler(ProductConfiguration_ItemDataBound);
                r.DataSource = Product.Configurations;
                r.DataBind();
            }

            // specifications
            List<Control> specsControls = FindControlByPrefix("BindSpec");
            if (specsControls != null && specsControls.Count > 0)
            {
                foreach (var control in specsControls)
                {
                    // Direct cast: every child whose ID starts with BindSpec must be a
                    // CUProductSpecifications, or an InvalidCastException is thrown.
                    var s = (CUProductSpecifications)control;
                    // A null Specifications list leaves every matching control unbound.
                    if (Product.Specifications == null) break;

                    s.DataSource = Product.Specifications;
                    s.DataBind();
                }
            }

            Repeater repCertificates = FindControl("BindCertificate") as Repeater;
            if (repCertificates != null)
            {
                repCertificates.DataSource = Product.Certifications;
                repCertificates.DataBind();
            }

            // Articles, order information and variants each have their own try block, so an
            // exception in one does not stop the others or the render.
            try
            {
                Repeater repArticle = FindControl("BindArticle") as Repeater;
                if (repArticle != null && Product.Articles != null)
                {
                    repArticle.DataSource = Product.Articles;
                    repArticle.DataBind();
                }
            }
            catch (Exception ex)
            {
                // ignored
            }

            // order information
            try
            {
                Repeater repOrderInformation = FindControl("BindOrderInformation") as Repeater;
                if (repOrderInformation != null && Product.OrderInformation != null)
                {
                    repOrderInformation.DataSource = Product.OrderInformation;
                    repOrderInformation.DataBind();
                }
            }
            catch (Exception ex)
            {
                // ignored
            }
            
            // product variant
            try
            {
                Repeater repProductVariant = FindControl("BindProductVariants") as Repeater;
                if (repProductVariant != null && Product.ProductVariants != null)
                {
                    repProductVariant.DataSource = Product.ProductVariants;
                    repProductVariant.DataBind();
                }
            }
            catch (Exception ex)
            {
                // ignored
            }
        }

        /// <summary>
        /// Only data rows (Item and AlternatingItem) are handled. Header, footer and separator rows
        /// return at once.
        /// </summary>
        private void ProductConfiguration_ItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            var r = e.Item.Parent as Repeater;
            if (e.Item.ItemType != ListItemType.AlternatingItem && e.Item.ItemType != ListItemType.Item) return;

            var productConfig = e.Item.DataItem as ProductConfiguration;
            var repConfigValue = e.Item.FindControl("configValue") as Repeater;
            if (repConfigValue != null && productConfig != null)
            {
                repConfigValue.DataSource = productConfig.Details;
                repConfigValue.DataBind();
            }
        }

        /// <summary>
        /// Reads the named property by reflection and trims it. A missing property, a null value or
        /// any other exception is swallowed, and the Literal keeps its existing text.
        /// </summary>
        private void BindTextData(string controlName, string propertyName)
        {
            Literal literalControl = FindControl(controlName) as Literal;
            if (literalControl != null)
            {
                try
                {
                    string value = Product.GetType().GetProperty(propertyName).GetValue(Product, null).ToString().Trim();
                    literalControl.Text = value;
                }
                catch
                {
                }
            }
        }

        private void BindTextValues()
        {
            // Bind Text Data to <Literal> Control
            foreach (KeyValuePair<string, string> pair in Common.textControlToBind)
                BindTextData(pair.Key, pair.Value);

            // bind basic price
            Literal literalBasicPrice = FindControl("BindBasicPrice") as Literal;
            // "N2" gives two decimals with group separators in the current culture, e.g. 1234.5
            // becomes "1,234.50" under en-US.
            if (literalBasicPrice != null)
                literalBasicPrice.Text = Product.BasicPrice.ToString("N2");

            // bind one single specification by identifier
            string specificationIdToDisplay = SettingHelper.GetSetting("PROD", "Display_Specification_id");
            // If several specifications share the id, the first one wins.
            var specificationItemToDisplay = Product.Specifications == null ? null : Product.Specifications.Where(s => s.Id.ToString() == specificationIdToDisplay).FirstOrDefault();
            if (specificationItemToDisplay != null)
            {
                var literalXSpecification = FindControl("BindXSpecification") as Literal;
                if (literalXSpecification != null) literalXSpecification.Text = specificationItemToDisplay.Value;

                literalXSpecification = FindControl("BindXSpecificationName") as Literal;
                if (literalXSpecification != null) literalXSpecification.Text = specificationItemToDisplay.Name;
            }
        }

        /// <summary>
        /// Shared by the accessories and affiliations repeaters. Data items that are not a Product
        /// are left visible and untouched.
        /// </summary>
        private void ProductItemDataBound(object sender, RepeaterItemEventArgs e)
        {
            if (e.Item.ItemType != ListItemType.AlternatingItem && e.Item.ItemType != ListItemType.Item) return;
            var product = e.Item.DataItem as Product;
            if (product == null) return;
            if (product.DetailPage != null)
            {
                // Preview is copied onto the related product's detail page before its Link is
                // read.
                product.DetailPage.Preview = this.Preview;
                HtmlAnchor link = e.Item.FindControl("BindDetailPageLink") as HtmlAnchor;
                if (link != null) link.HRef = product.DetailPage.Link;
            }
            else
                e.Item.Visible = false;
        }

        #region Static Subroutines

        /// <summary>
        /// Scans only direct children and skips controls without an ID. The match is a
        /// case-insensitive, current-culture StartsWith. It returns an empty list, never null, when
        /// nothing matches.
        /// </summary>
        protected List<Control> FindControlByPrefix(string prefix)
        {
            var controlRet = new List<Control>();
            foreach (Control control in Controls)
            {
                if (control != null && control.ID != null && control.ID.StartsWith(prefix, StringComparison.CurrentCultureIgnoreCase))
                {
                    controlRet.Add(control);
                }
            }
            return controlRet;
        }
        #endregion

    }
}
