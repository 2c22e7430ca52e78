/*
 * Builds and runs one parameterized SQL query that loads shop products with their
 * language-specific descriptions, tax rate and manufacturer, and fills this typed collection with
 * Product objects. Filter state lives in private fields that are set through properties or the
 * Search overloads. Each Search overload stores its arguments and then calls Load, so values from
 * earlier calls stay in effect. Load adds WHERE clauses only for filters that are set and binds
 * user values as SqlParameters. It appends a caller-chosen ORDER BY only after IsSafeSorting
 * accepts it, and while reading rows it can drop repeated pool members and look up each product's
 * manufacturer name.
 */
using System;
using System.Collections.Generic;
using System.Text.RegularExpressions;
using System.Data;
using System.Data.SqlClient;
using System.Collections;
using Microsoft.ApplicationBlocks.Data;
using Renmenex.ContentUpdate;

namespace Renmenex.Shop
{
    /// <summary>
    /// Typed list of Product over CollectionBase; the fields below are query filters read by Load,
    /// not per-item data.
    /// </summary>
    public class Products : System.Collections.CollectionBase
    {
        int mLanguageId = Renmenex.ContentUpdate.UtilCommon.GetDefaultLanguage();
        /// <summary>
        /// Zero or less means no pool filter; above zero restricts rows to that poolNr and orders
        /// by poolPosition unless Sorting is set.
        /// </summary>
        int mPoolNr = 0;
        /// <summary>
        /// An empty string disables each of the string filters below in Load.
        /// </summary>
        string mSearchString = "";
        string mProductNr = "";
        string mSortDirection = "";
        string[] mCategoryIDs = new string[] { };
        string mManufacturer = "";
        string mTitle = "";
        /// <summary>
        /// Above zero, Load adds TOP n, so 20 gives SELECT TOP 20; zero or less returns all
        /// matching rows.
        /// </summary>
        int mMaxProducts = 0;

        public Product this[int index]
        {
            get { return (Product) List[index]; }
            set { List[index] = value; }
        }
        public void Add(Product product)
        {
            List.Add(product);
        }
        public int MaxProducts
        {
            get
            {
                return mMaxProducts;
            }
            set
            {
                mMaxProducts = value;
            }
        }
        public int LanguageID
        {
            get
            {
                return mLanguageId;
            }
            set
            {
                mLanguageId = value;
            }
        }
        /// <summary>
        /// Raw ORDER BY text such as SHOP_PRODUCT.price; it is used only if IsSafeSorting accepts
        /// it together with SortDirection.
        /// </summary>
        public string Sorting { get; set; }
        public string SortDirection
        {
            get
            {
                return mSortDirection;
            }
            set
            {
                mSortDirection = value;
            }
        }
        /// <summary>
        /// Above zero, this adds an inner join to SHOP_PRODUCT_CATEGORY filtered by this id, and
        /// the value is copied onto every loaded Product.
        /// </summary>
        int mCategoryId;
        public int CategoryID
        {
            get
            {
                return mCategoryId;
            }
            set
            {
                mCategoryId = value;
            }
        }
        /// <summary>
        /// True widens status to anything below 10 and keeps repeated pool members; false keeps
        /// status 1 through 5 and drops repeats.
        /// </summary>
        bool mShowAll;
        bool mPromotion;
        /// <summary>
        /// When true, Load keeps only rows with promotion = 1; there is no getter, so the value
        /// shows only through Load's results.
        /// </summary>
        public bool Promotions
        {
            set
            {
                mPromotion = value;
            }
        }
        bool mNews;
        /// <summary>
        /// When true, Load keeps only rows with new = 1; like Promotions it is write-only.
        /// </summary>
        public bool News
        {
            set
            {
                mNews = value;
            }
        }
        public string ProductNr
        {
            get
            {
                return mProductNr;
            }
            set
            {
                mProductNr = value;
            }
        }
        public bool ShowAll
        {
            get
            {
                return mShowAll;
            }
            set
            {
                mShowAll = value;
            }
        }
        public int PoolNr
        {
            get
            {
                return mPoolNr;
            }
            set
            {
                mPoolNr = value;
            }
        }
        /// <summary>
        /// Sets only the free-text term, which Load matches with LIKE against the three
        /// descriptions, both texts, the product number and the manufacturer name; other filters
        /// keep their current values.
        /// </summary>
        public void Search(string searchString)
        {
            mSearchString = searchString;
            Load();
        }
        /// <summary>
        /// Overwrites the status mode and the language, then reloads with all other filters
        /// unchanged.
        /// </summary>
        public void Search(bool showAll, int langId)
        {
            mShowAll = showAll;
            mLanguageId = langId;
            Load();
        }
        /// <summary>
        /// Replaces product number, promotion flag, manufacturer, category list, title and language
        /// in one step; categoryIds must be non-null, and News, CategoryID, PoolNr and the sorting
        /// settings are left as they were.
        /// </summary>
        public void Search(string productNr, bool promotion, string manufacturer, string[] categoryIds, string title, int languageId)
        {
            this.ProductNr = productNr;
            this.Promotions = promotion;
            this.mCategoryIDs = categoryIds;
            this.mManufacturer = manufacturer;
            this.mLanguageId = languageId;
            this.mTitle = title;
            this.Load();
        }
        /// <summary>
        /// Accepts a comma-separated list of names made only of word characters, dots and square
        /// brackets, each optionally followed by ASC or DESC, ignoring case; direction must be
        /// empty or a single ASC or DESC. SHOP_PRODUCT.price, [position] with DESC passes, while
        /// price;x fails because the semicolon is outside the allowed set.
        /// </summary>
        private static bool IsSafeSorting(string sorting, string direction)
        {
            string item = @"[\w\.\[\]]+(\s+(ASC|DESC))?";
            if (!Regex.IsMatch(sorting, @"^\s*" + item + @"(\s*,\s*" + item + @")*\s*$", RegexOptions.IgnoreCase))
            {
                return false;
            }
            return string.IsNullOrEmpty(direction) || Regex.IsMatch(direction, @"^\s*(ASC|DESC)\s*$", RegexOptions.IgnoreCase);
        }
        /// <summary>
        /// Builds the statement in a fixed order: SELECT with optional TOP, joins, WHERE filters,
        /// category subquery, pool filter, then ORDER BY last. It never clears the collection, so
        /// each call appends to the items already present.
        /// </summary>
        public void Load()
        {
            System.Collections.Generic.List<SqlParameter> parameters = new System.Collections.Generic.List<SqlParameter>();
            string sql = "SELECT ";
            if (mMaxProducts > 0) {
                sql += " TOP " + mMaxProducts;
            }
            sql += @" SHOP_PRODUCT.product_id, SHOP_PRODUCT.manufacturer, SHOP_PRODUCT.productNr, SHOP_PRODUCT.price, SHOP_PRODUCT.promotion, SHOP_PRODUCT.promotionPrice, 
                      SHOP_PRODUCT.poolNr, SHOP_PRODUCT.poolPosition, SHOP_PRODUCT.retailDiscount, SHOP_PRODUCT.retailCode, SHOP_PRODUCT.new, 
                      SHOP_PRODUCT.created, SHOP_PRODUCT.status, SHOP_PRODUCT.modified, SHOP_PRODUCT.[position], 
                      SHOP_PRODUCTDESCRIPTION.description1, SHOP_PRODUCTDESCRIPTION.description2, SHOP_PRODUCTDESCRIPTION.description3, 
                      SHOP_PRODUCTDESCRIPTION.text1, SHOP_PRODUCTDESCRIPTION.text2,SHOP_PRODUCT.quantityunit,  SHOP_TAXCODE.taxRate, SHOP_PRODUCT.CustomAttribute, SHOP_MANUFACTURER.manufacturer
					FROM SHOP_PRODUCT INNER JOIN
                      SHOP_PRODUCTDESCRIPTION ON SHOP_PRODUCT.product_id = SHOP_PRODUCTDESCRIPTION.product_id INNER JOIN
                      SHOP_TAXCODE ON SHOP_PRODUCT.taxcode_id = SHOP_TAXCODE.taxcode_id left outer join SHOP_MANUFACTURER on SHOP_PRODUCT.manufacturer = SHOP_MANUFACTURER.manufacturer_id";
            // This join runs only with a category filter, so products without a category row are
            // not excluded otherwise.
            if (mCategoryId > 0)
            {
                sql += @" INNER JOIN  SHOP_PRODUCT_CATEGORY ON SHOP_PRODUCT.product_id = SHOP_PRODUCT_CATEGORY.product_id ";
            }
            // Rows with status 99 are always excluded, and only descriptions in the current
            // language match the join.
            sql += " WHERE SHOP_PRODUCT.status <> 99 AND SHOP_PRODUCTDESCRIPTION.language_id = @LanguageId ";
            parameters.Add(new SqlParameter("LanguageId", mLanguageId));

            if (mCategoryId > 0)
            {
                sql += " AND (SHOP_PRODUCT_CATEGORY.category_id = @CategoryId) ";
                parameters.Add(new SqlParameter("CategoryId", mCategoryId));
            }
            // With ShowAll, a status of 7 is listed; without it, only 1 to 5 pass, so 0 and 6 to 9
            // are hidden.
            if (mShowAll)
            {
                sql += " AND SHOP_PRODUCT.status < 10 ";
            }
            else
            {
                sql += " AND SHOP_PRODUCT.status < 6 AND SHOP_PRODUCT.status > 0 ";
            }
            if (mPromotion)
            {
                sql += " AND (promotion = 1) ";
            }
            if (mNews)
            {
                sql += " AND (new = 1) ";
            }
            // Substring match on the bound value: AB matches product number XAB1.
            if (mProductNr != "")
            {
                sql += " AND (productNr Like N'%' + @ProductNr + '%') ";
                parameters.Add(new SqlParameter("ProductNr", mProductNr));
            }
            if (mManufacturer != "")
            {
                sql += " AND (SHOP_PRODUCT.manufacturer = @Manufacturer) ";
                parameters.Add(new SqlParameter("Manufacturer", mManufacturer));
            }
            // Unlike the free-text search, the title only matches description1.
            if (mTitle != "")
            {
                sql += " AND (SHOP_PRODUCTDESCRIPTION.description1 Like N'%' + @Title + '%' AND SHOP_PRODUCTDESCRIPTION.language_id = @LanguageId)";
                parameters.Add(new SqlParameter("Title", mTitle));
            }
            if (mSearchString != "")
            {
                sql += @" AND ((SHOP_PRODUCTDESCRIPTION.description1 Like N'%' + @SearchString + '%') 
					 OR (SHOP_PRODUCTDESCRIPTION.description2 Like N'%' + @SearchString + '%') 
					 OR (SHOP_PRODUCTDESCRIPTION.description3 Like N'%' + @SearchString + '%') 
					 OR (SHOP_PRODUCTDESCRIPTION.text1 Like N'%' + @SearchString + '%') 
					 OR (SHOP_PRODUCTDESCRIPTION.text2 Like N'%' + @SearchString + '%') 
					 OR (SHOP_PRODUCT.productNr Like N'%' + @SearchString + '%' ) 
					 OR (SHOP_MANUFACTURER.manufacturer Like N'%' + @SearchString + '%' )) ";
                parameters.Add(new SqlParameter("SearchString", mSearchString));
            }
            // only for the given categoryids
            if (mCategoryIDs.Length > 0)
            {
                //product ids where categoryID is in
                sql += " and SHOP_PRODUCT.product_id in (select product_id from SHOP_PRODUCT_CATEGORY where category_id= @ProductCategory0 ";
                // The first id is bound on its own so the loop can prefix each further id with OR;
                // ids 3 and 7 give category_id= @ProductCategory0 OR
                // category_id=@ProductCategory1.
                parameters.Add(new SqlParameter("ProductCategory0", mCategoryIDs[0]));
                for (int i = 1; i < mCategoryIDs.Length; i++)
                {
                    string param = "ProductCategory" + i;
                    sql += " OR category_id=@" + param;
                    parameters.Add(new SqlParameter(param, mCategoryIDs[i]));
                }
                sql += ")";
            }

            //order
            if (!string.IsNullOrEmpty(Sorting))
            {
                // The pool condition is part of WHERE, so both branches add it before any ORDER
                // BY.
                if (mPoolNr > 0)
                {
                    sql += " AND (poolNr = @PoolNr ) ";
                    parameters.Add(new SqlParameter("PoolNr", mPoolNr));
                }
                // If the check fails, no ORDER BY is added at all and the database decides row
                // order.
                if (IsSafeSorting(Sorting, SortDirection))
                {
                    sql += " ORDER BY " + Sorting + " " + SortDirection;
                }
            }
            else
            {
                // Without explicit sorting, a pool filter orders by position inside the pool;
                // otherwise rows come by product id.
                if (mPoolNr > 0)
                {
                    sql += " AND (poolNr = @PoolNr ) ";
                    parameters.Add(new SqlParameter("PoolNr", mPoolNr));
                    sql += " ORDER BY poolPosition ";
                }
                else
                {
                    sql += " ORDER BY SHOP_PRODUCT.product_id ";
                }
            }
            // Pool numbers already added during this call, used to keep only the first product of
            // each pool.
            ArrayList pools = new ArrayList();
            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sql, parameters.ToArray()))
            {
                while (dr.Read())
                {
                    int poolNr = DBTools.ToInt32(dr["poolNr"]);
                    // Skips a row when no pool filter is set, the row's pool is nonzero and
                    // already seen, and ShowAll is false; rows in pools 5, 5, 0, 5 keep only the
                    // first 5 and the 0, and the query order decides which product represents a
                    // pool.
                    if ((mPoolNr <= 0 && poolNr != 0 && pools.Contains(poolNr)) && !mShowAll)
                    {
                        continue;
                    }
                    Product obj = new Product();
                    obj.ID = DBTools.ToInt32(dr["product_id"]);
                    obj.LanguageID = mLanguageId;
                    obj.Nr = DBTools.ToString(dr["productNr"]);
                    obj.Price = DBTools.ToDouble(dr["price"]);
                    obj.Promotion = DBTools.ToBoolean(dr["promotion"]);
                    obj.PromotionPrice = DBTools.ToDouble(dr["promotionPrice"]);
                    obj.PoolNr = poolNr;
                    obj.PoolPosition = DBTools.ToInt32(dr["poolPosition"]);
                    obj.RetailDiscount = DBTools.ToBoolean(dr["retailDiscount"]);
                    obj.RetailCode = DBTools.ToInt32(dr["retailCode"]);
                    obj.New = DBTools.ToBoolean(dr["new"]);
                    obj.Created = DBTools.ToString(dr["created"]);
                    obj.Modified = DBTools.ToString(dr["modified"]);
                    obj.Status = DBTools.ToInt32(dr["Status"]);
                    obj.Position = DBTools.ToInt32(dr["position"]);
                    obj.Description1 = DBTools.ToString(dr["description1"]);
                    obj.Description2 = DBTools.ToString(dr["description2"]);
                    obj.Description3 = DBTools.ToString(dr["description3"]);
                    obj.Text1 = DBTools.ToString(dr["text1"]);
                    obj.Text2 = DBTools.ToString(dr["text2"]);
                    obj.TaxRate = DBTools.ToDouble(dr["taxRate"]);
                    obj.CustomAttribute = DBTools.ToBoolean(dr["CustomAttribute"]);
                    // Taken from the filter, not the row, so it is 0 when no category filter was
                    // set.
                    obj.CategoryID = mCategoryId;
                    obj.QuantityUnit = DBTools.ToInt32(dr["quantityunit"]);

                    obj.Manufacturer = DBTools.ToInt32(dr["manufacturer"]);
                    // Calls Manufacturer.Load once for each product with a manufacturer id above 0
                    // while this reader is still open.
                    if (obj.Manufacturer > 0)
                    {
                        Manufacturer m = new Manufacturer();
                        m.ID = obj.Manufacturer;
                        m.Load();
                        obj.ManufacturerName = m.Manufacturername;
                    }
                    Add(obj);
                    // Only positive pool numbers are recorded, so products with pool 0 are never
                    // skipped.
                    if (poolNr > 0)
                    {
                        pools.Add(poolNr);
                    }
                }
            }
        }
    }
}
