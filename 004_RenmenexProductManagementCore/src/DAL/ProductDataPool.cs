/*
 * Reads product, category, document and price-list data from SQL Server with Dapper, sending every
 * query over one SqlConnection that the Conn property opens on first use and Dispose closes, so an
 * instance should be disposed when done. GetProduct is the central path: it reads one product row,
 * always adds categories, detail page, certifications, variants and images, and adds articles,
 * order information, accessories, affiliations, package relations, configurations, specifications,
 * documents and search parameters according to its flags. Accessories, affiliations, package
 * relations and variants are built by calling GetProduct again with most flags off. The other
 * public methods each run one stored procedure or text query and map the rows into model objects.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Data.SqlClient;
using Renmenex.ContentUpdate;
using Renmenex.ProductManagement.Core.Models;
using Dapper;

namespace Renmenex.ProductManagement.Core.DAL
{
    /// <summary>
    ///		Used to access the product data
    /// </summary>

    public class ProductDataPool : IDisposable
    {
        /// <summary>
        /// The single connection that all queries in this class share. It is created with the
        /// instance but stays closed until Conn is first read, and it is closed only in Dispose.
        /// </summary>
        private readonly SqlConnection _conn = new SqlConnection(DatabaseHelper.ConnectionString);

        /// <summary>
        /// Every query in the class reads this property, so the first query opens the connection
        /// and later queries reuse it. A connection found in any state other than Open is opened
        /// again before it is returned.
        /// </summary>
        protected SqlConnection Conn
        {
            get
            {
                if (_conn.State != ConnectionState.Open) _conn.Open();
                return _conn;
            }
        }

        /// <summary>
        /// Returns null when the procedure gives no row. Otherwise the name comes from the first
        /// row, and the product ids come from a second query that filters by category only, not by
        /// language. Each call therefore costs two round trips.
        /// </summary>
        public ProductCategory GetCategory(int categoryId, int languageId)
        {
            var pd =
                Conn.Query("udsp_PROD_Select_Category",
                    new { inCategory_ID = categoryId, inLanguage_ID = languageId },
                    commandType: CommandType.StoredProcedure);

            // Non-generic Dapper Query yields dynamic rows, which can be indexed by column name as
            // done here and throughout the class.
            var cat = pd.FirstOrDefault();
            if (cat != null)
            {
                ProductCategory pc = new ProductCategory
                {
                    Id = categoryId,
                    LanguageCode = languageId,
                    Name = cat["categoryName"].ToString()
                };


                // Unlike LoadProductCategories, this query has no Hide = 0 condition, so every
                // product link of the category is counted, including hidden ones.
                const string queryProduct =
                        "SELECT fk_PROD_base_product_id FROM PROD_base_Product_Category WHERE fk_PROD_base_Category_id = @inCategoryId";

                var categoryCIds = Conn.Query<int>(
                                       queryProduct, new { inCategoryId = categoryId },
                                       commandType: CommandType.Text)
                                       .ToList();
                // A fresh list is assigned before filling, so a category without products gets an
                // empty list rather than null.
                pc.ProductIds = new List<int>();
                pc.ProductIds.AddRange(categoryCIds);

                return pc;
            }

            return null;
        }

        /// <summary>
        /// Returns the procedure's ids in the order it yields them; no rows give an empty list.
        /// GetWebProductOverview also uses this as its fallback.
        /// </summary>
        public List<int> GetProductIds(int containerId)
        {
            List<int> RetVal;
            const string query = "udsp_PROD_Get_All_Products_InOverview";

            var ids = Conn.Query<int>(
                query, new { inContainerId = containerId },
                commandType: CommandType.StoredProcedure);

            RetVal = new List<int>();
            RetVal.AddRange(ids.ToArray());

            return RetVal;
        }

        /// <summary>
        /// Sends the web object, part, language and sorting options to the overview procedure and
        /// returns the ids in the order the procedure yields them. sortBy goes in as a parameter
        /// value, not as SQL text.
        /// </summary>
        public List<int> GetWebProductOverview(int objWebId, int objPartId, int languageId, bool isAscending, string sortBy, bool allowPositionSetting)
        {
            var retVal = new List<int>();

            const string query = "udsp_PROD_Data_WebProductOverview_GetListIDs";

            // Any exception from the sorting procedure is discarded, and the ids are read again
            // through GetProductIds with objPartId used as the container id. The caller then gets
            // an unsorted list instead of an error.
            try
            {

                var ids = Conn.Query<int>(
                query, new
                {
                    in_objId_Web = objWebId,
                    in_objId_Part = objPartId,
                    in_fk_LanguageId = languageId,
                    in_isAscending = isAscending,
                    in_sortBy = sortBy,
                    in_allowPositionSetting = allowPositionSetting
                },
                commandType: CommandType.StoredProcedure);

                retVal.AddRange(ids.ToArray());

            }
            catch (Exception)
            {

                retVal = GetProductIds(objPartId);
            }
            return retVal;
        }

        /// <summary>
        /// DISTINCT with ORDER BY yields each category id once, in ascending order. languageId is
        /// not used by this query.
        /// </summary>
        public List<int> GetCategoriesID(int containerId, int languageId)
        {

            const string queryCatIds = @"SELECT DISTINCT fk_PROD_base_category_id FROM PROD_Base_Object_Category
                        WHERE fk_obj_id = @inContainerId ORDER BY fk_PROD_base_category_id";

            var idsRow = Conn.Query<int>(
                queryCatIds,
                                    new { inContainerId = containerId },
                                    commandType: CommandType.Text).ToList();

            return idsRow.ToList();
        }

        /// <summary>
        /// Makes one GetCategory call, and so two queries, per id, keeping the input order. An id
        /// with no category row adds a null entry, so the result always has as many items as the
        /// input list.
        /// </summary>
        public List<ProductCategory> GetCategories(List<int> categoriesId, int languageId)
        {
            return categoriesId.Select(i => GetCategory(i, languageId)).ToList();
        }

        /// <summary>
        /// Shortcut that forwards mustHasProduct = false.
        /// </summary>
        public List<ProductCategory> GetSubCategories(int parentCategoryId, int languageId, int containerId, int levelCount)
        {
            return GetSubCategories(parentCategoryId, languageId, containerId, levelCount, false);
        }
        /// <summary>
        /// All five arguments go to one procedure. The direct (int) casts on the id and level
        /// columns require those columns to hold int values, because unboxing any other type
        /// throws. Checked goes through DatabaseHelper.ToBoolean instead.
        /// </summary>
        public List<ProductCategory> GetSubCategories(int parentCategoryId, int languageId, int containerId, int levelCount, bool mustHasProduct)
        {
            var pd =
                 Conn.Query("udsp_PROD_Select_All_SubCategories",
                     new { inParentCategoryId = parentCategoryId, inLanguageId = languageId, inContainerId = containerId,
                         inLevelCount = levelCount, inMustHasProduct= mustHasProduct },
                     commandType: CommandType.StoredProcedure);
            return pd
                .Select(qr => new ProductCategory
                {
                    Id = (int)qr["PROD_base_Category_id"],
                    LanguageCode = languageId,
                    Name = qr["categoryName"].ToString(),
                    Level = (int)qr["level"],
                    Checked = DatabaseHelper.ToBoolean(qr["Checked"])
                })
                .ToList();
        }

        /// <summary>
        /// This overload takes a productType but no search-parameter or configuration flag. It
        /// forwards isLoadSearchParam = false and isLoadConfiguration = false to the full overload.
        /// </summary>
        public Product GetProduct(int productId, int languageId, bool isLoadAccessories,
            bool isLoadSpecifications, bool isLoadAffiliations, bool firstImageOnly,
            bool isLoadArticle, bool isLoadOrderInfo, int webId, string productType)
        {
            return GetProduct(productId, languageId, isLoadAccessories, isLoadSpecifications, isLoadAffiliations, firstImageOnly, false, isLoadArticle,
                 isLoadOrderInfo, webId, productType, false);

        }

        /// <summary>
        /// This overload has no productType and forwards an empty string as the detail page type.
        /// Calls that name isLoadConfiguration, or that pass a bool after webId (as LoadAccessories
        /// and GetProductCategoryNavs do), resolve here, because the other ten-argument overload
        /// expects a string in that position.
        /// </summary>
        public Product GetProduct(int productId, int languageId, bool isLoadAccessories,
            bool isLoadSpecifications, bool isLoadAffiliations, bool firstImageOnly,
            bool isLoadArticle, bool isLoadOrderInfo, int webId=0,
            bool isLoadConfiguration = false)
        {

            return GetProduct(productId, languageId, isLoadAccessories, isLoadSpecifications, isLoadAffiliations, firstImageOnly, false, isLoadArticle,
                 isLoadOrderInfo, webId, "", isLoadConfiguration);

        }

        /// <summary>
        /// Returns null when the product procedure gives no row. Otherwise it builds the product
        /// from that row and runs the loaders in a fixed order: the always-run ones first, then the
        /// flag-driven ones, and images last.
        /// </summary>
        public Product GetProduct(int productId, int languageId, bool isLoadAccessories,
    bool isLoadSpecifications, bool isLoadAffiliations, bool firstImageOnly, bool isLoadSearchParam,
    bool isLoadArticle, bool isLoadOrderInfo, int webId, string productType, bool isLoadConfiguration = false)
        {
            var pd =
                Conn.Query("udsp_PROD_Select_Product",
                    new { inProduct_ID = productId, inLanguage_ID = languageId },
                    commandType: CommandType.StoredProcedure);

            // Only the first row is used; any further rows the procedure returns are ignored.
            var data = pd.FirstOrDefault();
            Product product = null;
            if (data != null)
            {

                // BasicPrice is always 0 here. Packaging and ProductPackaging are both read from
                // product_packaging, and DesignType and ProductDesignType are both read from
                // product_design_type. Every text field passes through EditorReplaceUmlaut.
                product = new Product
                {
                    Id = DatabaseHelper.ToInt32(data["PROD_base_Product_id"]),
                    LanguageCode = languageId,
                    Name = DatabaseHelper.ToString(data["product_name"]),
                    ProductTypeId = DatabaseHelper.ToInt32(data["fk_PROD_code_product_type_id"]),
                    ShortDescription =
                        DatabaseHelper.ToString(data["ShortDescription"]).EditorReplaceUmlaut(),

                    Description = DatabaseHelper.ToString(data["description"]).EditorReplaceUmlaut(),

                    TechnicalDescription =
                        DatabaseHelper.ToString(data["technicalDescription"]).EditorReplaceUmlaut(),

                    Usage = DatabaseHelper.ToString(data["usage"]).EditorReplaceUmlaut(),

                    Advantages = DatabaseHelper.ToString(data["advantages"]).EditorReplaceUmlaut(),

                    Packaging = DatabaseHelper.ToString(data["product_packaging"]).EditorReplaceUmlaut(),

                    DesignType = DatabaseHelper.ToString(data["product_design_type"]).EditorReplaceUmlaut(),

                    ProductUnit = DatabaseHelper.ToString(data["product_unit"]).EditorReplaceUmlaut(),

                    ProductNr = DatabaseHelper.ToString(data["product_nr"]).EditorReplaceUmlaut(),

                    ProductDesignType = DatabaseHelper.ToString(data["product_design_type"]).EditorReplaceUmlaut(),

                    ProductPackaging = DatabaseHelper.ToString(data["product_packaging"]).EditorReplaceUmlaut(),

                    Availability = DatabaseHelper.ToString(data["AvailabilityName"]).EditorReplaceUmlaut(),

                    BasicPrice = 0,

                    ProductVariantDefinitionId = DatabaseHelper.ToInt32(data["fk_PROD_Base_ProductVariant_Type_id"]),

                    ProductVariantMainProductId = DatabaseHelper.ToInt32(data["fk_PROD_Base_Product_id_MainProduct_byVariant"])
                };
            }
            else
            {
                return null;
            }


            // These four loaders run for every product, including nested ones. Each accessory,
            // affiliation, package or variant therefore also costs these queries plus an image
            // query. LoadProductVariants calls GetProduct for each variant, but it returns early
            // for products whose main-product id is not zero.
            LoadProductCategories(product);
            LoadDetailPage(product, webId, productType);
            LoadCertification(product);

            LoadProductVariants(product);

            if (isLoadArticle)
                LoadArticle(product);

            if (isLoadOrderInfo)
                LoadOrderInformation(product);


            if (isLoadAccessories)
                LoadAccessories(product, webId);

            if (isLoadAffiliations)
                LoadAffiliations(product, webId);

            // Package relations load whenever accessories or affiliations are requested.
            // isLoadConfiguration is passed on, so packaged products load their own configurations
            // too.
            if (isLoadAccessories || isLoadAffiliations)
            {
                LoadPackageRelations(product, webId, isLoadConfiguration);
            }

            // Any one of the three flags triggers configuration loading. A nested package product
            // called with only isLoadConfiguration = true therefore still gets its configurations.
            if (isLoadAccessories || isLoadAffiliations || isLoadConfiguration)
            {
                LoadConfiguration(product, languageId);
            }

            if (isLoadSpecifications)
                LoadProductSpecification(product);

            // firstImageOnly also suppresses documents. Nested products always pass true, so they
            // get no documents and at most one image.
            if (!firstImageOnly)
                LoadDocuments(product);

            if (isLoadSearchParam)
            {
                LoadSearchParamValue(product);
            }
            LoadImages(product, firstImageOnly);

            return product;
        }

        /// <summary>
        /// Exceptions are swallowed, so a failed query leaves Certifications unassigned and
        /// GetProduct carries on. LoadArticle, LoadOrderInformation, LoadSearchParamValue,
        /// LoadDetailPage and LoadProductVariants work the same way; the loaders without try/catch
        /// let their exceptions reach the caller of GetProduct.
        /// </summary>
        private void LoadCertification( Product product)
        {
            try
            {
                var certifications =Conn.Query<Certification>(
                    "udsp_PROD_Select_Product_Certificate_List",
                    new { intProductId = product.Id, inLanguageId = product.LanguageCode },
                    commandType: CommandType.StoredProcedure).ToList();

                product.Certifications = certifications;
            }
            catch (Exception)
            {
            }
        }
        /// <summary>
        /// Every row is read, and only rows with Active set are kept, filtered in memory after the
        /// query.
        /// </summary>
        private void LoadArticle(Product product)
        {
            try
            {
                var articles = Conn.Query<Article>(
                     "udsp_PROD_Select_Product_Article_List",
                     new { intProductId = product.Id, inLanguageId = product.LanguageCode },
                     commandType: CommandType.StoredProcedure).Where(a => a.Active).ToList();

                product.Articles = articles;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// As with articles, inactive order-information rows are removed in memory after the query.
        /// </summary>
        private void LoadOrderInformation(Product product)
        {
            try
            {
                var orderInformations = 
                    Conn.Query<OrderInformation>(
                     "udsp_PROD_Select_Product_OrderInformation_List",
                     new { intProductId = product.Id, inLanguageId = product.LanguageCode },
                    commandType: CommandType.StoredProcedure).Where(o => o.Active).ToList();

                product.OrderInformation = orderInformations;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Only the product id is sent; this procedure gets no language argument.
        /// </summary>
        private void LoadSearchParamValue(Product product)
        {
            try
            {
                var searchParamValue =
                Conn.Query<ProductSearchParamValue>("udsp_PROD_Get_Product_SearchParamValue",
                    new { inProdId = product.Id },
                    commandType: CommandType.StoredProcedure).ToList();

                product.SearchParamValues = searchParamValue;
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// FirstOrDefault on an int sequence gives 0 when there is no row. The positive check
        /// therefore leaves DetailPage unset both for a missing row and for a zero or negative id.
        /// </summary>
        private void LoadDetailPage(Product product, int webId, string detailPageType)
        {
            try
            {
                var detailPageId =
                    Conn.Query<int>("udsp_PROD_Get_Product_DetailPageId",
                        new { inProdId = product.Id, inObjId = webId, in_PageType = detailPageType },
                        commandType: CommandType.StoredProcedure).FirstOrDefault();

                if (detailPageId > 0)
                    product.DetailPage = new Page(detailPageId);


            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Each accessory id causes a full nested GetProduct call with only the first image. If
        /// that call finds no product row it returns null, and that null is added to the list. The
        /// overload used passes an empty detail page type.
        /// </summary>
        private void LoadAccessories(Product product, int webId)
        {
            product.Accessories = new List<Product>();
            var pd = Conn.Query("udsp_PROD_Select_Product_Accessories_Ext",
                    new { inProduct_ID = product.Id, inLanguage_ID = product.LanguageCode },
                    commandType: CommandType.StoredProcedure);

            foreach (var da in pd)
            {
                // The direct (int) cast requires the accessory id column to hold an int value.
                product.Accessories.Add(
                    GetProduct(
                        (int)da["fk_PROD_base_Product_id_Accessories"],
                        product.LanguageCode,
                        isLoadAccessories: false, isLoadSpecifications: false, isLoadAffiliations: false,
                        firstImageOnly: true, isLoadArticle: false,
                        isLoadOrderInfo: false, webId: webId, isLoadConfiguration: false));
            }
        }

        /// <summary>
        /// Same pattern as LoadAccessories, except that the procedure returns the ids directly as
        /// ints and gets no language argument.
        /// </summary>
        private void LoadAffiliations(Product product, int webId)
        {
            product.Affiliations = new List<Product>();
            var pd = Conn.Query<int>("udsp_PROD_Select_Product_Affiliations_Ext",
                    new { in_Prod_ID = product.Id },
                    commandType: CommandType.StoredProcedure);

            foreach (var affiliationId in pd)
            {
                product.Affiliations.Add(
                    GetProduct(affiliationId,
                        product.LanguageCode,
                        isLoadAccessories: false, isLoadSpecifications: false, isLoadAffiliations: false,
                        firstImageOnly: true, isLoadArticle: false,
                        isLoadOrderInfo: false, webId: webId, isLoadConfiguration: false));
            }
        }

        /// <summary>
        /// Same pattern as the other relation loaders, but isLoadConfig is forwarded so that each
        /// packaged product loads its own configurations when the outer call asked for them.
        /// </summary>
        private void LoadPackageRelations(Product product, int webId, bool isLoadConfig)
        {
            product.PackageRelations = new List<Product>();

            var pd = Conn.Query<int>("udsp_PROD_Select_Product_Package_Relation",
                    new { in_Prod_ID = product.Id },
                    commandType: CommandType.StoredProcedure);
            foreach (var packageId in pd)
            {
                product.PackageRelations.Add(
                    GetProduct(packageId,
                        product.LanguageCode,
                        isLoadAccessories: false, isLoadSpecifications: false, isLoadAffiliations: false,
                        firstImageOnly: true, isLoadArticle: false,
                        isLoadOrderInfo: false, webId: webId, isLoadConfiguration: isLoadConfig));
            }
        }

        /// <summary>
        /// Loads all configurations and all details in two queries, then groups the details in
        /// memory by ConfigurationId. For example, configurations 1 and 2 with details for ids 1, 1
        /// and 2 give configuration 1 two details and configuration 2 one. A detail matching no
        /// configuration is dropped.
        /// </summary>
        private void LoadConfiguration(Product product, int languageId)
        {
            product.Configurations = Conn.Query<Models.ProductConfiguration>("udsp_PROD_Get_Product_Configuration",
                    new { in_ProductId = product.Id, in_LanguageId = languageId },
                    commandType: CommandType.StoredProcedure).ToList();

            var details = Conn.Query<ProductConfigurationDetail>("udsp_PROD_Get_Product_Configuration_Detail",
                    new { in_ProductId = product.Id, in_LanguageId = languageId },
                    commandType: CommandType.StoredProcedure).ToList();

            foreach (var config in product.Configurations)
            {
                config.Details = details.Where(d => d.ConfigurationId == config.ConfigurationId).ToList();
            }
        }

        /// <summary>
        /// Hide = 0 skips hidden category links, and DISTINCT with ORDER BY yields each category
        /// once in ascending order.
        /// </summary>
        private void LoadProductCategories(Product product)
        {
            const string queryProduct = @"SELECT DISTINCT fk_PROD_base_Category_id FROM PROD_base_Product_Category
                        WHERE fk_PROD_base_Product_id = @productId AND Hide = 0
                                ORDER BY fk_PROD_base_Category_id";

            product.CategoriesId = new List<int>();

            var categoryIds = Conn.Query<int>(queryProduct,
                                    new { productId = product.Id },
                                    commandType: CommandType.Text)
                                    .ToList();

            product.CategoriesId.AddRange(categoryIds.ToArray());

        }

        /// <summary>
        /// The list is created before the query, so if the query throws, the product keeps an empty
        /// list and the exception propagates. Id and SpecificationTypeId are both filled from the
        /// same column.
        /// </summary>
        private void LoadProductSpecification(Product product)
        {
            const string query = "udsp_PROD_Select_Product_Specifications_List";

            product.Specifications = new List<Specification>();




            var specFilters = Conn.Query(query,
                                    new
                                    {
                                        inProductTypeId = product.ProductTypeId,
                                        inProd_ID = product.Id,
                                        inLanguageId = product.LanguageCode
                                    },
                                    commandType: CommandType.StoredProcedure).ToList();

            foreach (var specFilter in specFilters)
            {
                product.Specifications.Add(new Specification
                {
                    Id = DatabaseHelper.ToInt32(specFilter["fk_PROD_code_Specification_id"]),
                    Name = DatabaseHelper.ToString(specFilter["specificationName"]).EditorReplaceUmlaut(),

                    Value = DatabaseHelper.ToString(specFilter["SpecificationValue"]).EditorReplaceUmlaut(),
                    SpecificationTypeId = DatabaseHelper.ToInt32(specFilter["fk_PROD_code_Specification_id"])
                });
            }
        }

        /// <summary>
        /// The result is not materialized, so in first-only mode FirstOrDefault reads just the
        /// first row. With no rows, Images stays the empty list created above. Image order is
        /// whatever the procedure returns.
        /// </summary>
        private void LoadImages(Product product, bool firstOnly)
        {
            product.Images = new List<ProductImage>();
            // Load Image path with loader proc    
            var sqlContainer =
                Conn.Query("udsp_PROD_base_Product_Image_GetProductImage",
                    new { inProduct_ID = product.Id, inLanguage_ID = product.LanguageCode },
                    commandType: CommandType.StoredProcedure);

            if (firstOnly)
            {
                var first = sqlContainer.FirstOrDefault();
                if (first == null) return;

                product.Images.Add(
                    new ProductImage
                    {

                        FileName = DatabaseHelper.ToString(first["ImageName"]),
                        ImagePath = DatabaseHelper.ToString(first["ImagePath"]),
                        Position = DatabaseHelper.ToInt32(first["position"]),
                        Description = DatabaseHelper.ToString(first["Description"])
                    });
            }
            else
            {
                product.Images = sqlContainer.Select(s => new ProductImage
                {

                    FileName = DatabaseHelper.ToString(s["ImageName"]),
                    ImagePath = DatabaseHelper.ToString(s["ImagePath"]),
                    Position = DatabaseHelper.ToInt32(s["position"]),
                    Description = DatabaseHelper.ToString(s["Description"])
                }).ToList();
            }
        }

        /// <summary>
        /// The empty list assigned first is replaced by the mapped result. The per-product mapping
        /// does not read the download-type columns.
        /// </summary>
        private void LoadDocuments(Product product)
        {
            product.Documents = new List<ProductDocument>();
            var sqlContainer = Conn.Query("udsp_PROD_Select_Product_Download_List_FrontEnd",
                    new { inProduct_ID = product.Id, inLanguage_ID = product.LanguageCode },
                    commandType: CommandType.StoredProcedure);


            product.Documents = sqlContainer.Select(s => new ProductDocument
            {
                Name = DatabaseHelper.ToString(s["Name"]),
                Filename = DatabaseHelper.ToString(s["FileDownload"]),
                FilePath = DatabaseHelper.ToString(s["FilePath"]),
                FileSize = DatabaseHelper.ToInt32(s["FileSize"])
            }).ToList();

        }


        /// <summary>
        /// Loads the documents of the given download type
        /// </summary>
        public List<ProductDocument> LoadDocumentByDownloadType(int downloadTypeId,int languageId)
        {
            
            // Passes -1 as the product id together with a download type filter. Unlike
            // LoadDocuments, the mapping also reads DownloadTypeId and DownloadTypeName.
            var sqlContainer = Conn.Query("udsp_PROD_Select_Product_Download_List_FrontEnd",
                    new
                    {
                        inProduct_ID = -1,
                        inLanguage_ID = languageId,
                        inProductDownload_Type_ID = downloadTypeId
                    },
                    commandType: CommandType.StoredProcedure);

            return sqlContainer.Select(s => new ProductDocument
            {
                Name = DatabaseHelper.ToString(s["Name"]),
                Filename = DatabaseHelper.ToString(s["FileDownload"]),
                FilePath = DatabaseHelper.ToString(s["FilePath"]),
                FileSize = DatabaseHelper.ToInt32(s["FileSize"]),
                DownloadTypeId = DatabaseHelper.ToInt32(s["DownloadTypeId"]),
                DownloadTypeName = DatabaseHelper.ToString(s["DownloadTypeName"])
            }).ToList();
        }

        /// <summary>
        /// 加载产品文档,根据groupbytype 可以进行按中类型分组,
        /// 用于工艺参数表页面的使用
        /// </summary>
        public List<ProductDocument> LoadDocumentWithSort(int productId, int languageId, string sorting, string groupByType)
        {
            // A null or empty groupByType becomes "0", and a null or empty sorting becomes
            // "position". Both are then sent as parameter values together with a download id of 0.
            if (string.IsNullOrEmpty(groupByType))
                groupByType = "0";

            if(string.IsNullOrEmpty(sorting))
                sorting = "position";


            var sqlContainer = Conn.Query("udsp_PROD_Select_Product_Download_List_FrontEnd",
                    new
                    {
                        inProduct_ID = productId,
                        inLanguage_ID = languageId,
                        inProductDownload_id = 0,
                        in_sorting = sorting,
                        in_groupbytype = groupByType
                    },
                    commandType: CommandType.StoredProcedure);

            return sqlContainer.Select(s => new ProductDocument
            {
                Name = DatabaseHelper.ToString(s["Name"]),
                Filename = DatabaseHelper.ToString(s["FileDownload"]),
                FilePath = DatabaseHelper.ToString(s["FilePath"]),
                FileSize = DatabaseHelper.ToInt32(s["FileSize"]),
                DownloadTypeId = DatabaseHelper.ToInt32(s["DownloadTypeId"]),
                DownloadTypeName = DatabaseHelper.ToString(s["DownloadTypeName"])
            }).ToList();
        }

        /// <summary>
        /// A priceListId of 0 returns null rather than an empty list. The column prefix is chosen
        /// from the id: 1 (or any id below 1) reads the BasicPL_ columns, and any id above 1 reads
        /// the CustPL_ columns. For example, id 7 reads CustPL_OfficialPrice. product_id,
        /// product_nr and VAT are read without a prefix.
        /// </summary>
        public List<Pricelist> GetPriceLists(int priceListId)
        {
            if (priceListId == 0) return null;

            const string query = "udsp_PROD_Get_PriceList_ById";

            var queryContainer = Conn.Query(query,
                    new { _pricelistId = priceListId }, commandType: CommandType.StoredProcedure).ToList();

            string columnPrefix = priceListId > 1 ? "CustPL_" : "BasicPL_";

            return queryContainer.Select(q => new Pricelist
            {
                Id = DatabaseHelper.ToInt32(q["product_id"]),
                Nr = q["product_nr"].ToString(),
                P1 = DatabaseHelper.ToDecimal(q[columnPrefix + "OfficialPrice"]),
                P2 = DatabaseHelper.ToDecimal(q[columnPrefix + "YourPrice"]),
                Disc = DatabaseHelper.ToDecimal(q[columnPrefix + "Discount"]),
                Offer = DatabaseHelper.ToBoolean(q[columnPrefix + "IsOffer"]),
                Text = DatabaseHelper.ToInt32(q[columnPrefix + "PriceText_Id"]),
                Vat = DatabaseHelper.ToInt32(q["VAT"])
            }).ToList();


        }

        /// <summary>
        /// Unlike GetPriceLists there is no zero check here. Every id is sent to the procedure, and
        /// no rows give an empty list.
        /// </summary>
        public List<PriceDiscount> GetPriceListDiscount(int priceListId)
        {
            const string query = "udsp_PROD_Get_PriceList_Discount_ById";

            var queryContainer = Conn.Query(query,
                    new { _pricelistId = priceListId }, commandType: CommandType.StoredProcedure).ToList();

            var retVal = (from x in queryContainer
                          select new PriceDiscount
                          {
                              Id = DatabaseHelper.ToInt32(x["ProductId"]),
                              Disc = DatabaseHelper.ToDecimal(x["Discount"]),
                              F = DatabaseHelper.ToInt32(x["Quantity_From"]),
                              T = DatabaseHelper.ToInt32(x["Quantity_To"])
                          }).ToList();

            return retVal;
        }

        /// <summary>
        /// Scalar fields come from the first row. The per-language dictionaries keep the first
        /// value seen for each fk_language_id, so rows for languages 1, 1 and 2 give keys 1 and 2
        /// holding the first and third rows' values. The image entry is ImagePath and ImageName
        /// joined with no separator. Returns null when there are no rows.
        /// </summary>
        public ProductInfo GetProductInfo(int productId, int priceListId)
        {
            const string query = "udsp_PROD_base_product_Get_NameAndImage";

            var queryContainer = Conn.Query(query,
                        new { _productId = productId, _priceListId = priceListId },
                        commandType: CommandType.StoredProcedure).ToList();

            ProductInfo pf = new ProductInfo();
            if (queryContainer.Count > 0)
            {
                var firstRow = queryContainer.First();
                pf.Id = DatabaseHelper.ToInt32(firstRow["PROD_base_Product_id"]);
                pf.Nr = DatabaseHelper.ToString(firstRow["product_nr"]);
                pf.PId = DatabaseHelper.ToInt32(firstRow["BasicPriceList"]);
                pf.Names = new Dictionary<int, string>();
                pf.Imgs = new Dictionary<int, string>();
                pf.Url = new Dictionary<int, string>();
                pf.Func = new Dictionary<int, string>();
                pf.Txt = new Dictionary<int, string>();

                foreach (var row in queryContainer)
                {

                    var languageId = DatabaseHelper.ToInt32(row["fk_language_id"]);
                    if (!pf.Names.ContainsKey(languageId))
                        pf.Names.Add(languageId, DatabaseHelper.ToString(row["product_name"]));
                    if (!pf.Imgs.ContainsKey(languageId))
                        pf.Imgs.Add(languageId, DatabaseHelper.ToString(row["ImagePath"]) + DatabaseHelper.ToString(row["ImageName"]));
                    if (!pf.Func.ContainsKey(languageId))
                        pf.Func.Add(languageId, DatabaseHelper.ToString(row["PriceTextFunctionName"]));
                    if (!pf.Txt.ContainsKey(languageId))
                        pf.Txt.Add(languageId, DatabaseHelper.ToString(row["PriceDefinition_PriceFrom_Name"]));
                }

                // The detail page is built from the first row's DetailPageId, with Preview turned
                // off and IsMail turned on before any link is read. Url is filled only when the
                // page's class is the page class; otherwise it stays empty.
                Page pp = new Page(DatabaseHelper.ToInt32(firstRow["DetailPageId"]));
                pp.Preview = false;
                pp.IsMail = true;
                if (pp.ClassId == (int)CUClass.Page)
                {
                    // LanguageCode is switched before each Link read, so each language gets the
                    // link for that language. Because Url.Add is used, a language listed twice
                    // would throw.
                    foreach (Language ll in pp.Languages)
                    {
                        pp.LanguageCode = ll.Id;
                        pf.Url.Add(ll.Id, pp.Link);
                    }
                }

                return pf;
            }
            return null;
        }

        /// <summary>
        /// Returns null in two cases: for priceListId 0, and for any exception, which is written to
        /// DevLog under this method's name with its message. Callers cannot tell these two cases
        /// apart.
        /// </summary>
        public List<PriceListInfo> GetPriceListInfos(int priceListId, int containerId, int languageId)
        {
            try
            {
                if (priceListId == 0) return null;


                var queryContainer = Conn.Query("udsp_PROD_Select_Product_PriceList",
                        new { _pricelistId = priceListId, _containerId = containerId, _languageId = languageId },
                        commandType: CommandType.StoredProcedure).ToList();


                var retVal = (from q in queryContainer
                              select new PriceListInfo
                              {
                                  // Dapper gives null for database NULLs, which is why the text
                                  // columns fall back to "". The three prices use Math.Round's
                                  // default banker's rounding to two places: 12.345 becomes 12.34
                                  // and 12.355 becomes 12.36.
                                  Cur = DatabaseHelper.ToString(q["Currently"]),
                                  CatId = DatabaseHelper.ToInt32(q["Category_Id"]),
                                  CatName = q["category_Name"] != null ? q["category_Name"].ToString() : "",
                                  ProId = DatabaseHelper.ToInt32(q["Product_id"]),
                                  ProNr = q["product_nr"] != null ? q["product_nr"].ToString() : "",
                                  ProName = q["product_name"] != null ? q["product_name"].ToString() : "",
                                  FuncId = DatabaseHelper.ToInt32(q["PriceTextFunctionId"]),
                                  FuncName = DatabaseHelper.ToString(q["PriceTextFunctionName"]),
                                  PrcText = q["PriceText"] != null ? q["PriceText"].ToString() : "",
                                  DisPer = DatabaseHelper.ToDecimal(q["DiscountPercent"]),
                                  PrcBasicETax = Math.Round(DatabaseHelper.ToDecimal(q["Price_Basic_ExcludingTax"]), 2),
                                  PrcITax = Math.Round(DatabaseHelper.ToDecimal(q["Price_IncludingTax"]), 2),
                                  PrcETax = Math.Round(DatabaseHelper.ToDecimal(q["Price_ExcludingTax"]), 2),
                                  Tax = DatabaseHelper.ToDecimal(q["Tax"]),
                                  VldFr = DatabaseHelper.ToDateTime(q["Price_Date_ValidFrom"]),
                                  VldTo = DatabaseHelper.ToDateTime(q["Price_Date_ValidTo"]),
                                  QDId = DatabaseHelper.ToInt32(q["PROD_base_Product_PriceQuantityDiscountDefinition_id"]),
                                  QDName = DatabaseHelper.ToString(q["QuantityDiscountName"])
                              }).ToList();
                return retVal;
            }
            catch (Exception ex)
            {
                Renmenex.ContentUpdate.DevLog.Write("GetPriceListInfos", ex.Message);
            }
            return null;
        }

        /// <summary>
        /// A priceListId of 0 returns null. Any other id always returns an object, and when no row
        /// matches for that language its name and dates keep their defaults. Only the name and the
        /// two validity dates are copied from the row.
        /// </summary>
        public PriceListDescription GetPriceListDescription(int priceListId, int languageId)
        {
            if (priceListId == 0) return null;

            const string query = "SELECT Reference, PriceList_Name, Date_ValidFrom, Date_ValidTo "
                + " FROM udvw_PROD_base_Pricelist WHERE fk_language_id  = @language_id AND PROD_base_Pricelist_id = @Pricelist_id";

            var queryContainer = Conn.Query(query, new { Pricelist_id = priceListId, language_id = languageId }, commandType: CommandType.Text).ToList();

            var priceListDescription = new PriceListDescription();
            if (queryContainer.Count > 0)
            {
                var firstRow = queryContainer.First();
                priceListDescription.Name = firstRow["PriceList_Name"].ToString();
                priceListDescription.ValidFrom = DatabaseHelper.ToDateTime(firstRow["Date_ValidFrom"]);
                priceListDescription.ValidTo = DatabaseHelper.ToDateTime(firstRow["Date_ValidTo"]);
            }


            return priceListDescription;

        }

        /// <summary>
        /// Only an exactly empty string returns null; a null string is passed on to the procedure.
        /// The whole list string goes in as a single parameter value.
        /// </summary>
        public List<QuantityDiscountInfo> GetQuantityDiscountInfos(string quantityIdList)
        {
            if (quantityIdList == string.Empty) return null;


            var queryContainer = Conn.Query("udsp_PROD_Select_Product_QuantityDiscountList",
                        new { quantityIdList = quantityIdList }, commandType: CommandType.StoredProcedure).ToList();


            var retVal = (from q in queryContainer
                          select new QuantityDiscountInfo()
                          {
                              Id = DatabaseHelper.ToInt32(q["PROD_base_Product_PriceQuantityDiscountDefinition_id"]),
                              N = q["QuantityDiscountName"] != null ? q["QuantityDiscountName"].ToString() : "",
                              VldFr = DatabaseHelper.ToDateTime(q["Date_ValidFrom"]),
                              VldTo = DatabaseHelper.ToDateTime(q["Date_ValidTo"]),
                              QFr = DatabaseHelper.ToInt32(q["Quantity_From"]),
                              QTo = DatabaseHelper.ToInt32(q["Quantity_To"]),
                              D = DatabaseHelper.ToDecimal(q["Discount"])
                          }).ToList();
            return retVal;
        }

        /// <summary>
        /// Returns the first bool the procedure yields, or false when it yields no row.
        /// </summary>
        public bool CheckPriceListUpToDate(DateTime priceListDate)
        {
            return Conn.Query<bool>("udsp_PROD_Check_PriceList_UpToDate",
                        new { inPricelistDate = priceListDate },
                        commandType: CommandType.StoredProcedure).FirstOrDefault();
        }

        /// <summary>
        /// A null parameter object sends the procedure no parameters.
        /// </summary>
        public List<int> GetAllProductIds()
        {
            return Conn.Query<int>("udsp_PROD_Get_All_Products_Search", null, commandType: CommandType.StoredProcedure).ToList();
        }

        public List<SearchParamValue> GetAvailableSearchParamValues(int languageId)
        {
            return Conn.Query<SearchParamValue>("udsp_PROD_Get_Product_Available_SearchParamValue",
                    new { LanguageId = languageId },
                    commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// languageId and webId are not sent to the procedure; they are used only to load each
        /// nav's first product. That product is loaded with only its first image, and only when the
        /// nav reports itself as single-product and has a nonzero FirstProductId.
        /// </summary>
        public List<ProductCategoryNav> GetProductCategoryNavs(int objNavId, int languageId, int webId = 0)
        {
            var listNavs = Conn.Query<ProductCategoryNav>("udsp_PROD_Get_All_Products_ByPage",
                    new { inObjId_Nav = objNavId },
                    commandType: CommandType.StoredProcedure).ToList();

            foreach (var pn in listNavs)
            {
                if (pn.IsSingleProduct() && pn.FirstProductId != 0)
                {
                    pn.FirstProduct = GetProduct(pn.FirstProductId , languageId, false, false, false, true, false, false,webId,false);
                }
            }

            return listNavs;
        }

        /// <summary>
        /// Closes the connection if it is not already closed, then disposes it. The instance should
        /// not be used afterwards, because Conn would try to open the disposed connection.
        /// </summary>
        public void Dispose()
        {
            if (_conn != null)
            {
                if (_conn.State != ConnectionState.Closed) _conn.Close();
                _conn.Dispose();
            }
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Only a main product, one whose ProductVariantMainProductId is 0, lists its variants.
        /// Every other product gets an empty list, which is what stops variant loading from
        /// recursing further. The list is assigned before the loop, so an exception caught partway
        /// leaves the variants added so far.
        /// </summary>
        private void LoadProductVariants(Product product)
        {
            try
            {
                if (product == null)
                    return;
                product.ProductVariants = new List<Product>();

                if (product.ProductVariantMainProductId != 0)
                    return;

                // The procedure is called with language 0, but each variant is then loaded in the
                // parent product's language.
                var pd = Conn.Query("udsp_PROD_List_ProductVariant",
                        new { inProductId = product.Id, inLanguageId = 0 },
                        commandType: CommandType.StoredProcedure).ToList();

                foreach (var da in pd)
                {
                    // Rows whose product_id value is null are skipped.
                    if (da["product_id"] != null && !da["product_id"].Equals(typeof(DBNull)))
                    {
                        var productId = 0;

                        // If parsing fails, productId stays 0. The variant is then skipped
                        // whenever GetProduct finds no product for that id.
                        int.TryParse(da["product_id"].ToString(),out productId);

                        // Each variant loads its specifications and first image only, with no
                        // detail page type and webId 0.
                        var productVariant = GetProduct(productId, product.LanguageCode, false, true, false, true, false, false,0,false);

                        if (productVariant == null)
                        {
                            continue;
                        }
                        //增加售卖细节
                        productVariant.DurationKey = da["DurationKey"] != null ? da["DurationKey"].ToString() : "";
                        // Each variant also triggers a separate price query in the parent's
                        // language.
                        productVariant.ParticipatorKey = da["ParticipatorKey"] != null ? da["ParticipatorKey"].ToString() : "";
                        productVariant.Prices = GetPrices(productId, product.LanguageCode);
                        product.ProductVariants.Add(productVariant);
                    }
                }
            }
            catch (Exception)
            {
            }
        }

        /// <summary>
        /// Returns the procedure's rows mapped by Dapper onto ProductVariantSpecificationItem by
        /// column name.
        /// </summary>
        public List<ProductVariantSpecificationItem> VariantListByType(int productVariantId, int langId)
        {
            return Conn.Query<ProductVariantSpecificationItem>("udsp_PROD_List_SpecificationList_ByType",
                           new { inProductVariantId = productVariantId, inLanguageId = langId },
                           commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// LoadProductVariants also uses this to fill each variant's Prices.
        /// </summary>
        public List<ProductPrice> GetPrices(int productId, int langId)
        {
            return Conn.Query<ProductPrice>("udsp_PROD_Select_ProductPrices",
                           new { prodId = productId, lang_Id = langId },
                           commandType: CommandType.StoredProcedure).ToList();
        }

        /// <summary>
        /// 获取产品分类下所有产品的id,以便于在导航栏中加载
        /// 也可以获得子页面上的所有productid与pageid的对应关系
        /// </summary>
        /// <returns>key:PageId 子页面的id ,value 页面所属的产品Id </returns>
        public Dictionary<int, int> ProductSubPagesId(int overviewPageId)
        {
            // Each row becomes one entry keyed by PageId. An empty ProductId maps to 0, so a row
            // with PageId 12 and an empty ProductId gives 12 → 0. A PageId repeated in two rows
            // makes ToDictionary throw, and non-numeric text makes int.Parse throw.
            return Conn.Query("udsp_PROD_List_Product_SubPages",
                    new
                    {
                        in_pageId = overviewPageId
                    },
                    commandType: CommandType.StoredProcedure)
                    .ToDictionary(
                        kv => int.Parse(kv["PageId"].ToString()),
                        kv => (!string.IsNullOrEmpty(kv["ProductId"].ToString())
                            ? int.Parse(kv["ProductId"].ToString()) : 0)
                    );
        }

    }
}
