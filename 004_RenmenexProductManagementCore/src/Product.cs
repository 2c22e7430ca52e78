/*
 * Product model that also loads data. Its static helpers create a ProductDataPool to get product
 * lists, search values and category navigation. Durations and Participators fetch variant
 * specifications lazily through one pool kept for each instance. The image properties read the
 * first entry of Images, and the lookup helpers return null or "" when nothing matches.
 * HasProductVariants, the image properties and StrCategoriesId use ProductVariants, Images and
 * CategoriesId without a null check, so those lists must be filled first.
 */
using System.Collections.Generic;
using System.Linq;
using Renmenex.ProductManagement.Core.DAL;
using Renmenex.ProductManagement.Core.Models;
using Renmenex.ContentUpdate;

namespace Renmenex.ProductManagement.Core
{
    public class Product : BaseModel
    {
        private List<ProductPrice> _prices;

        public bool IsAccessory;
        public string Name { get; set; }
        public decimal BasicPrice { get; set; }
        public string ShortDescription { get; set; }
        public string Description { get; set; }         
        public string TechnicalDescription { get; set; }
        public string Advantages { get; set; }
        public string Usage { get; set; }
        public string DesignType { get; set; }
        public string Packaging { get; set; }
        public string ProductUnit { get; set; }
        public string ProductNr { get; set; }
        public string ProductDesignType { get; set; }
        public string ProductPackaging { get; set; }
        public string Availability { get; set; }
        public int ProductTypeId { get; set; }
        public int ProductVariantDefinitionId { get; set; }
        public int ProductVariantMainProductId { get; set; }
        public List<int> CategoriesId { get; set; }
        public List<Product> Accessories { get; set; }
        public List<Product> Affiliations { get; set; }
        public List<Product> PackageRelations { get; set; }
        public List<Product> ProductVariants { get; set; }
        public List<Specification> Specifications { get; set; }
        public List<ProductImage> Images { get; set; }
        public List<Certification> Certifications { get; set; }
        public List<Article> Articles { get; set; } 
        public List<OrderInformation> OrderInformation { get; set; }
        public List<ProductDocument> Documents { get; set; }
        public List<ProductSearchParamValue> SearchParamValues { get; set; }
        public List<ProductConfiguration> Configurations { get; set; }
        public List<ProductPrice> Prices { get; set; }

        /// <summary>
        /// Returns null when Prices is null or no entry has this PriceListId; if several entries
        /// match, the first in list order wins.
        /// </summary>
        public ProductPrice GetPrice(int priceListId)
        {
            return Prices == null ? null : Prices.FirstOrDefault(p => p.PriceListId == priceListId);
        }

        //Helper
        public bool IsProductVariant()
        {
            // A nonzero ProductVariantMainProductId marks this product as a variant of another
            // product.
            return ProductVariantMainProductId != 0;
        }

        public bool HasProductVariants()
        {
            return ProductVariants.Count > 0;
        }

        public string ProductImage
        {
            get
            {
                // Takes Images[0] in list order, not sorted by Position. An empty list gives "",
                // and the large, medium and small properties below follow the same rule.
                return Images.Count <= 0 ? "" : Images[0].Url;
            }
        }

        public string ProductImageLarge
        {
            get { return Images.Count <= 0 ? "" : Images[0].UrlLarge; }
        }

        public string ProductImageMedium
        {
            get { return Images.Count <= 0 ? "" : Images[0].UrlMedium; }
        }

        public string ProductImageSmall
        {
            get { return Images.Count <= 0 ? "" : Images[0].UrlSmall; }
        }

        public string StrCategoriesId
        {
            get
            {
                // Wraps each id in brackets and adds a comma after it. Ids 3 and 7 give "[3],[7]"
                // once the trailing comma is trimmed, and an empty list gives "".
                return CategoriesId.Aggregate("", (current, c) => current + ("[" + c + "],")).TrimEnd(',');
            }
        }
        public Page DetailPage;
        /// <summary>
        /// Gets all products
        /// </summary>
        public static List<Product> GetProducts(int langId)
        {
            // Reads every id first, then calls GetProduct once per id with the same fixed
            // arguments, so the number of loads grows with the product count.
            var dataPool = new ProductDataPool();
            var productIds = dataPool.GetAllProductIds();
            return productIds.Select(pid => dataPool.GetProduct(pid, langId, false, false, false, true, true, false, 0, false)).ToList();
        }

        public static List<SearchParamValue> GetProductAvailableSearch(int langId)
        {
            var dataPool = new ProductDataPool();
            return dataPool.GetAvailableSearchParamValues(langId);
        }

        public static List<ProductCategoryNav> GetCategoryNavs(int rootPageId, int langId, int webId = 0)
        {
            var dataPool = new ProductDataPool();
            return dataPool.GetProductCategoryNavs(rootPageId, langId, webId);
        }

        private List<ProductVariantSpecificationItem> _durations;

        public List<ProductVariantSpecificationItem> Durations
        {
            get
            {
                // Loaded on first access and then cached for this instance, so later changes to
                // ProductVariantDefinitionId or LanguageCode are not reflected. Only items with
                // SpecificationId 28 are kept.
                if (_durations == null)
                {
                    _durations = GetSpecificationList(ProductVariantDefinitionId, LanguageCode).Where(s => s.SpecificationId == 28).ToList();
                }

                return _durations;
            }
        }

        private List<ProductVariantSpecificationItem> _participators;

        public List<ProductVariantSpecificationItem> Participators
        {
            get
            {
                // Cached the same way as Durations but filled by its own query, keeping
                // SpecificationId 27. The first access of each list costs one VariantListByType
                // call.
                if (_participators == null)
                {
                    _participators = GetSpecificationList(ProductVariantDefinitionId, LanguageCode).Where(s => s.SpecificationId == 27).ToList();
                }

                return _participators;
            }
        }

        public int DurationValId { get; set; }
        public int ParticipatorValId { get; set; }
        public string DurationKey { get; set; }
        public string ParticipatorKey { get; set; }

        private ProductDataPool _pool;

        private List<ProductVariantSpecificationItem> GetSpecificationList(int variantTypeId, int langId)
        {
            // One ProductDataPool is created on first need and reused for every later
            // specification lookup by this product.
            if (_pool == null)
                _pool = new ProductDataPool();

            return _pool.VariantListByType(variantTypeId, langId);
        }

        public string GetSpecificationById(int specificationCodeId)
        {
            var result = "";

            // Matches on Specification.Id and returns the Value of the first match. A null or
            // empty list, or no match, gives "".
            if (Specifications != null && Specifications.Count > 0)
            {
                foreach (var specification in Specifications.Where(s => s.Id == specificationCodeId))
                {
                    return specification.Value;
                }
            }
            
            return result;
        }

        /// <summary>
        /// Products start visible until a caller sets this to false.
        /// </summary>
        public bool IsVisible = true;
    }
}
