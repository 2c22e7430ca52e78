/*
 * Represents one shop product and moves it to and from SHOP_PRODUCT and its link tables. Load
 * fills the scalar fields from the product row joined with its tax code, then adds the
 * manufacturer name and the texts in LanguageID. Save writes the fields through a stored procedure
 * that hands back the product ID, then saves each ProductDescription under that ID. Property
 * getters read related data such as categories, quantity prices, images and pool members from the
 * database and mostly cache it in private fields, so set ID, and LanguageID where it is used,
 * before those properties are first read.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Web.Services;
using System.Web;
using Microsoft.ApplicationBlocks.Data;

using Renmenex.ContentUpdate;


using Renmenex.Contact;

namespace Renmenex.Shop
{

	/// <summary>
	/// Summary description for Product.
	/// </summary>
	public class Product
	{   
        #region constructors, properties, private members
        /// <summary>
        /// Used by RemoveCategories; it removes every category link of the product, whatever the
        /// category.
        /// </summary>
        private const string DeleteShopProductCategory = "Delete SHOP_PRODUCT_CATEGORY Where product_id = @product_id";

        /// <summary>
        /// Both dates start at the current time and ID starts at 0, which Save replaces with the
        /// value the stored procedure returns; the language comes from the site default.
        /// </summary>
        public Product()
		{
            this.ExpireDate = DateTime.Now;
            this.ActiveDate = DateTime.Now;
            
            this.QuantityUnit = 0;
            this.Price2 = 0;
            this.Price = 0;
            this.New = false;
            this.RetailDiscount = false;
            this.PromotionPrice = 0;
            this.Promotion = false;
			this.Nr = "";
            this.LanguageID = UtilCommon.GetDefaultLanguage();
            this.ID = 0;
        }  
      
        public int ID { get; set; }
        public int LanguageID { get; set; }
       
        public int Manufacturer { get; set; }
        public string ManufacturerName { get; set; }
        public string Nr { get; set; }
        public string Description1 { get; set; }
        public string Description2 { get; set; }
        public string Description3 { get; set; }
        public string Text1 { get; set; }
        public string Text2 { get; set; }      
        public bool Promotion{ get; set; }
        public double PromotionPrice { get; set; }
        public int PoolPosition { get; set; }
        public bool RetailDiscount { get; set; }
        public int RetailCode { get; set; }
        public bool New { get; set; }
        public string Created { get; set; }
        public int Status { get; set; }
        public string Modified { get; set; }
        public int Position { get; set; }
        public double TaxRate { get; set; }
        public int TaxCode { get; set; }
        public  double Price { get; set; }
        public double Price2 { get; set; }
        public bool CustomAttribute { get; set; }
        public int QuantityUnit { get; set; }
        public DateTime ActiveDate { get; set; }
        public DateTime ExpireDate { get; set; }
        public int ProductTypeId { get; set; }
        public long EANCode { get; set; }

		/// <summary>
		/// Formats Price with group separators and two decimals: 1234.5 gives "1,234.50" and 0.5
		/// gives "0.50". The separator characters follow the current culture.
		/// </summary>
		public string PriceFormat
		{
            get 
            { 
                string return_value;
                return_value = Price.ToString("###,###,##0.00");
                return return_value;
            }
		}

		/// <summary>
		/// Uses the same format as PriceFormat, applied to PromotionPrice.
		/// </summary>
		public string PromotionPriceFormat
		{
			get
			{
				string return_value;
				return_value = PromotionPrice.ToString("###,###,##0.00");
                return return_value;
			}
		}

        private int mPoolNr;
        /// <summary>
        /// Setting the pool number also queries the database for the next position in that pool and
        /// writes it to PoolPosition. Set ID first, because SetPoolPosition leaves out the row with
        /// the current ID.
        /// </summary>
        public int PoolNr
        {
            get { return mPoolNr; }
            set 
            {
                mPoolNr = value; 
                SetPoolPosition();
            }
        }

        private ProductPool mPool;
        /// <summary>
        /// Each read builds and loads a new ProductPool from PoolNr; a PoolNr of 0 means no pool
        /// and returns null.
        /// </summary>
        public ProductPool Pool
        {
            get 
            {
                if (this.PoolNr != 0)
                {
                    ProductPool productpool = new ProductPool();
                    productpool.ID = this.PoolNr;
                    productpool.Load();
                    return productpool;
                }
                else 
                    return null;
            }
            set { this.mPool = value; }
        }


        private int mCategoryID = 0;
        /// <summary>
        /// Zero means not yet known, so the first read looks up one linked category. If the product
        /// has no category link, the value stays 0 and every later read queries again. Save reads
        /// this property, so saving can trigger that lookup.
        /// </summary>
        public int CategoryID
        {
            get 
            {
                if (this.mCategoryID == 0)
                {
                    this.mCategoryID = this.LoadCategoryId();
                }
                return this.mCategoryID;
            }
            set { this.mCategoryID = value; }
        }



        private Categories mCategories = null;
        /// <summary>
        /// Loaded on first read for the current ID and LanguageID and then cached; assigning null
        /// makes the next read load again.
        /// </summary>
        public Categories Categories
        {
            get
            {
                if (this.mCategories == null)
                {
                    this.LoadCategories();
                }
                return this.mCategories;

            }
            set { this.mCategories = value; }
        }


        private Products mProductPool = null;
        /// <summary>
        /// On first read, builds a Products list for this product's pool number and language, loads
        /// it once and keeps it. Later changes to PoolNr or LanguageID do not refresh the cached
        /// list.
        /// </summary>
        public Products ProductPool
        {
            get
            {
                if (this.mProductPool == null)
                {
                    this.mProductPool = new Products();
                    this.mProductPool.PoolNr = mPoolNr;
                    this.mProductPool.LanguageID = LanguageID;

                    mProductPool.Load();
                }
                return this.mProductPool;
            }
        }


        private QuantityPrices mQuantityPrices = null ;
        /// <summary>
        /// Loaded on first read from SHOP_QUANTITYPRICING and cached until it is set to null.
        /// </summary>
        public QuantityPrices QuantityPrices
        {
            get
            {
                if (this.mQuantityPrices == null)
                {
                    this.loadQuantityPrice();
                }
                return this.mQuantityPrices;

            }
            set { this.mQuantityPrices = value; }
        }


        private ProductDescriptions mProductDescriptions;
        /// <summary>
        /// Created empty on first read; nothing in this class loads it from the database. Save
        /// writes every entry in it under the product ID.
        /// </summary>
        public ProductDescriptions ProductDescriptions
        {
            get 
            {
                return mProductDescriptions ?? (mProductDescriptions = new ProductDescriptions());
            }
            set
            {
                mProductDescriptions = value;
            } 
        }
        

        private Images mImages;
        /// <summary>
        /// Loaded on first read; Load sets the field back to null, so the next read returns the
        /// images of the product just loaded.
        /// </summary>
        public Images Images
        {
            get
            {
                if (this.mImages == null)
                    this.LoadImages();
                return mImages;
            }
            set { mImages = value; }
        }

        private Files mFiles;
        /// <summary>
        /// Every read calls LoadFiles, which builds a new collection, so a value assigned through
        /// the setter is replaced on the next read.
        /// </summary>
        public Files Files
        {
            get
            {
                this.LoadFiles();
                return mFiles;
            }
            set { mFiles = value; }
        }

        #endregion constructors, properties, private members



        /// <summary>
        /// Links the product to a category through a stored procedure using the current ID; a new
        /// product needs Save first so that it has its ID.
        /// </summary>
        public void AddCategory(int categoryID)
        {
            SqlParameter[] parameters = new SqlParameter[2];
            parameters[0] = new SqlParameter("@category_id", SqlDbType.Int);
            parameters[0].Value = categoryID;
            parameters[1] = new SqlParameter("@product_id", SqlDbType.Int);
            parameters[1].Value = this.ID;

            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_InsertProductCategory", parameters);
        }

        /// <summary>
        /// Removes only the link between this product and the given category; the category row
        /// itself is not touched.
        /// </summary>
        public void RemoveCategory(int categoryID)
        {
            SqlParameter[] parameters = new SqlParameter[2];
            parameters[0] = new SqlParameter("@category_id", SqlDbType.Int);
            parameters[0].Value = categoryID;
            parameters[1] = new SqlParameter("@product_id", SqlDbType.Int);
            parameters[1].Value = this.ID;

            const string strSql = "Delete SHOP_PRODUCT_CATEGORY Where product_id = @product_id AND category_id = @category_id";
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, strSql, parameters);

        }


        public void RemoveCategories()
        {
            SqlParameter[] parameters = new SqlParameter[1];
            parameters[0] = new SqlParameter("@product_id", SqlDbType.Int);
            parameters[0].Value = this.ID;

            const string strSql = DeleteShopProductCategory;
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, strSql, parameters);
        }


		public void Save()
		{
            SqlParameter[] parameters = new SqlParameter[23];

            parameters[0] = new SqlParameter("@product_id", SqlDbType.Int);
            parameters[0].Direction = ParameterDirection.InputOutput;
            parameters[0].Value = this.ID;

            parameters[1] = new SqlParameter("@productNr", SqlDbType.VarChar, 50);
            parameters[1].Value = this.Nr;

            parameters[2] = new SqlParameter("@created", SqlDbType.DateTime);
            // A missing or empty Created value is set to the current time; any other value is kept
            // and passed to the conversion below.
            if (string.IsNullOrEmpty(this.Created))
            {
                Created = System.DateTime.Now.ToString(System.Globalization.CultureInfo.CurrentCulture);
            }
            // Created is held as text, so it is parsed with the current culture; a string that
            // culture cannot read makes Convert.ToDateTime throw before anything is written.
            parameters[2].Value = System.Convert.ToDateTime(Created, System.Globalization.CultureInfo.CurrentCulture);

            parameters[3] = new SqlParameter("@status", SqlDbType.Int);
            parameters[3].Value = this.Status;

            parameters[4] = new SqlParameter("@CustomAttribute", SqlDbType.Bit);
            parameters[4].Value = this.CustomAttribute;

            parameters[5] = new SqlParameter("@poolNr", SqlDbType.Int);
            parameters[5].Value = this.PoolNr;

            parameters[6] = new SqlParameter("@poolPosition", SqlDbType.Int);
            parameters[6].Value = this.PoolPosition;

            parameters[7] = new SqlParameter("@new", SqlDbType.Bit);
            parameters[7].Value = this.New;

            parameters[8] = new SqlParameter("@retailCode", SqlDbType.Int);
            parameters[8].Value = this.RetailCode;

            parameters[9] = new SqlParameter("@retailDiscount", SqlDbType.Bit);
            parameters[9].Value = this.RetailDiscount;

            parameters[10] = new SqlParameter("@promotion", SqlDbType.Bit);
            parameters[10].Value = this.Promotion;

            parameters[11] = new SqlParameter("@price", SqlDbType.Decimal);
            parameters[11].Value = this.Price;

            parameters[12] = new SqlParameter("@promotionPrice", SqlDbType.Decimal);
            parameters[12].Value = this.PromotionPrice;

            parameters[13] = new SqlParameter("@taxcode_id", SqlDbType.Int);
            parameters[13].Value = this.TaxCode;

            parameters[14] = new SqlParameter("@position", SqlDbType.Int);
            parameters[14].Value = this.Position;

            parameters[15] = new SqlParameter("@categoryID", SqlDbType.Int);
            // Reading CategoryID here may run LoadCategoryId when no category is cached.
            parameters[15].Value = this.CategoryID;

            parameters[16] = new SqlParameter("@manufacturerID", SqlDbType.Int);
            parameters[16].Value = this.Manufacturer;

            parameters[17] = new SqlParameter( "@quantityunit", SqlDbType.Int );
            parameters[17].Value = this.QuantityUnit;
            
            parameters[18] = new SqlParameter("@activeDate", SqlDbType.DateTime);
            // Both dates default to the time the object was built, so a product whose dates were
            // never set or loaded is saved with that time.
            parameters[18].Value = this.ActiveDate;

            parameters[19] = new SqlParameter("@expireDate", SqlDbType.DateTime);
            parameters[19].Value = this.ExpireDate;

            parameters[20] = new SqlParameter( "@productType_Id", SqlDbType.Int );
            parameters[20].Value = this.ProductTypeId;

            parameters[21] = new SqlParameter("@price2", SqlDbType.Decimal);
            parameters[21].Value = this.Price2;

            parameters[22] = new SqlParameter("@EANCode", SqlDbType.BigInt);
            parameters[22].Value = this.EANCode;


            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveProduct", parameters);
            // The ID must be taken from the parameter before the descriptions below are saved,
            // because each description is stamped with it; for a new product the ID is only known
            // at this point.
            this.ID = Convert.ToInt32(parameters[0].Value);

            // Each description gets the product ID before its own Save, so descriptions added to a
            // product that was not yet stored end up under the new ID.
            for (int i = 0; i < ProductDescriptions.Count; i++)
            {
                ProductDescriptions[i].ProductID = ID;
                ProductDescriptions[i].Save();

            }
        }

        /// <summary>
        /// Finds the position after the highest one used by other products in the same pool. For
        /// example, others at positions 1, 2 and 5 give 6. If the pool has no other products, MAX
        /// returns NULL, the conversion throws, the empty catch swallows it and the position stays
        /// 1.
        /// </summary>
        private void SetPoolPosition()
        {
            SqlParameter[] parameters = {
                                new SqlParameter("ProductId", this.ID), 
                                new SqlParameter("PoolNr", this.PoolNr) };
            string strSql =
                " SELECT max(poolPosition)+1 as pos" +
                " FROM SHOP_PRODUCT WHERE SHOP_PRODUCT.product_id <> @ProductId AND SHOP_PRODUCT.PoolNr=@PoolNr ";

            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql, parameters))
            {
                // The default for an empty pool; it is kept when the conversion below fails.
                PoolPosition = 1;
                if (dr.Read())
                {
                    try
                    {
                        PoolPosition = System.Convert.ToInt32(dr["pos"]);
                    }
                    catch
                    {

                    }
                }
            }
        }

		/// <summary>
		/// Reads the row for the current ID. Because of the inner join with SHOP_TAXCODE, a product
		/// whose tax code has no matching row returns nothing and, like an unknown ID, leaves every
		/// field unchanged.
		/// </summary>
		public void Load()
		{
            string strSql =
                " SELECT SHOP_PRODUCT.product_id, SHOP_PRODUCT.productNr, SHOP_PRODUCT.price, SHOP_PRODUCT.price2, SHOP_PRODUCT.promotion, SHOP_PRODUCT.promotionPrice, " +
                " SHOP_PRODUCT.poolNr, SHOP_PRODUCT.poolPosition, SHOP_PRODUCT.retailDiscount, SHOP_PRODUCT.retailCode, SHOP_PRODUCT.new, SHOP_PRODUCT.created, " +
                " SHOP_PRODUCT.status, SHOP_PRODUCT.modified, SHOP_PRODUCT.[position], SHOP_PRODUCT.CustomAttribute, SHOP_PRODUCT.Manufacturer, SHOP_PRODUCT.QuantityUnit, SHOP_PRODUCT.taxcode_id, SHOP_TAXCODE.taxRate," +
                " activeDate,expireDate,SHOP_PRODUCT.productType_Id,SHOP_PRODUCT.EANCode " +
                " FROM SHOP_PRODUCT INNER JOIN SHOP_TAXCODE ON SHOP_PRODUCT.taxcode_id = SHOP_TAXCODE.taxcode_id " +
                " WHERE SHOP_PRODUCT.product_id= @ProductId ";

            using (SqlDataReader dr =
                SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql,
                    new SqlParameter[] { new SqlParameter("ProductId", this.ID) }))
            {
                if (dr.Read())
                {
                    ID = DBTools.ToInt32(dr["product_id"]);
                    Nr = DBTools.ToString(dr["productNr"]);
                    Price = DBTools.ToDouble(dr["price"]);
                    Promotion = DBTools.ToBoolean(dr["promotion"]);
                    PromotionPrice = DBTools.ToDouble(dr["promotionPrice"]);
                    // Writes the backing field instead of PoolNr so the setter does not run
                    // SetPoolPosition and replace the stored pool position read on the next line.
                    mPoolNr = DBTools.ToInt32(dr["poolNr"]);
                    PoolPosition = DBTools.ToInt32(dr["poolPosition"]);
                    RetailDiscount = DBTools.ToBoolean(dr["retailDiscount"]);
                    RetailCode = DBTools.ToInt32(dr["retailCode"]);
                    New = DBTools.ToBoolean(dr["new"]);
                    Created = DBTools.ToString(dr["created"]);
                    Modified = DBTools.ToString(dr["modified"]);
                    Status = DBTools.ToInt32(dr["Status"]);
                    Position = DBTools.ToInt32(dr["position"]);
                    TaxCode = DBTools.ToInt32(dr["taxcode_id"]);
                    TaxRate = DBTools.ToDouble(dr["taxRate"]);
                    CustomAttribute = DBTools.ToBoolean(dr["CustomAttribute"]);
                    Manufacturer = DBTools.ToInt32(dr["manufacturer"]);
                    QuantityUnit = DBTools.ToInt32(dr["quantityUnit"]);
                    this.ActiveDate = DBTools.ToDateTime(dr["activeDate"]);
                    this.ExpireDate = DBTools.ToDateTime(dr["expireDate"]);
                    this.ProductTypeId = DBTools.ToInt32(dr["productType_id"]);
                    this.EANCode = DBTools.ToInt64(dr["EANCode"]);
                    this.Price2 = DBTools.ToDouble(dr["price2"]);

                    // The manufacturer name is looked up only for a positive manufacturer ID;
                    // otherwise ManufacturerName keeps its current value.
                    if (Manufacturer > 0)
                    {
                        Manufacturer manufacturer = new Manufacturer();
                        manufacturer.ID = this.Manufacturer;
                        manufacturer.Load();
                        ManufacturerName = manufacturer.Manufacturername;
                    }


                    // The texts are read for LanguageID, so set the language before calling Load.
                    SqlParameter[] parameter = {
                        new SqlParameter("ProductId", ID), 
                        new SqlParameter("LanguageId", LanguageID)
                    };

                    using (
                        SqlDataReader dr2 =
                            SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text,
                                "Select SHOP_PRODUCTDESCRIPTION.description1, " + 
                                " SHOP_PRODUCTDESCRIPTION.description2, " + 
                                " SHOP_PRODUCTDESCRIPTION.description3, " +
                                " SHOP_PRODUCTDESCRIPTION.text1, " + 
                                " SHOP_PRODUCTDESCRIPTION.text2, " +
                                " SHOP_PRODUCTDESCRIPTION.quantityUnit" +
                                " from SHOP_PRODUCTDESCRIPTION" + 
                                " where SHOP_PRODUCTDESCRIPTION.language_id =@LanguageId" +
                                " AND SHOP_PRODUCTDESCRIPTION.product_id= @ProductId ",parameter))
                    {
                        // If there is no description row in that language, the five text fields
                        // keep the values they held before.
                        if (dr2.Read())
                        {
                            Description1 = DBTools.ToString(dr2["description1"]);
                            Description2 = DBTools.ToString(dr2["description2"]);
                            Description3 = DBTools.ToString(dr2["description3"]);
                            Text1 = DBTools.ToString(dr2["text1"]);
                            Text2 = DBTools.ToString(dr2["text2"]);
                        }
                    }
                    // Clears the cached images so the next Images read loads those of the product
                    // just read.
                    mImages = null;
                }
            }
        }

        /// <summary>
        /// Replaces the cached list with one QuantityPrice per row for this product, each stamped
        /// with the product ID. The query has no ORDER BY, so the rows come in no fixed order.
        /// </summary>
        private void loadQuantityPrice()
        {
            mQuantityPrices = new QuantityPrices();
            SqlParameter[] parameters = {new SqlParameter("ProductId", ID)};

            string strSql = "SELECT quantityPricing_id, price, quantity " +
                            " FROM SHOP_QUANTITYPRICING " +
                            " WHERE product_id = @ProductId ";

            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql, parameters))
            {
                while (dr.Read())
                {
                    QuantityPrice quantityPrice = new QuantityPrice();
                    quantityPrice.ProductID = this.ID;
                    quantityPrice.ID = DBTools.ToInt32(dr["quantityPricing_id"]);
                    quantityPrice.Price = DBTools.ToDouble(dr["price"]);
                    quantityPrice.Quantity = DBTools.ToInt32(dr["quantity"]);
                    mQuantityPrices.Add(quantityPrice);
                }
            }

        }

        /// <summary>
        /// Joins the product's category links with category names in LanguageID and with the
        /// category relation table for level and status, ordered by level. A category appears once
        /// for each relation row that names it as the child.
        /// </summary>
        private void LoadCategories()
        {
            this.mCategories = new Categories();
            SqlParameter[] parameters = {new SqlParameter("ProductId", ID), new SqlParameter("LanguageId", LanguageID)};

            const string strSql = "SELECT  SHOP_CATEGORY.name, SHOP_CATEGORY.text, SHOP_CATEGORY.category_id, SHOP_CATEGORYRELATION.[level],  SHOP_CATEGORYRELATION.status\r\n" +
                                  "FROM SHOP_CATEGORY INNER JOIN SHOP_PRODUCT_CATEGORY ON SHOP_CATEGORY.category_id = SHOP_PRODUCT_CATEGORY.category_id INNER JOIN\r\n" +
                                  "SHOP_CATEGORYRELATION ON SHOP_PRODUCT_CATEGORY.category_id = SHOP_CATEGORYRELATION.childcategory_id\r\n" +
                                  "WHERE (SHOP_PRODUCT_CATEGORY.product_id = @ProductId) AND (SHOP_CATEGORY.language_id = @LanguageId) ORDER BY SHOP_CATEGORYRELATION.[level] ";

            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql, parameters))
            {
                while (dr.Read())
                {
                    Category category = new Category();
                    category.ID = DBTools.ToInt32(dr["category_id"]);
                    category.Name = DBTools.ToString(dr["name"]);
                    category.LanguageID = LanguageID;
                    category.Level = DBTools.ToInt32(dr["level"]);
                    category.Status = DBTools.ToInt32(dr["status"]);

                    this.mCategories.Add(category);
                }
            }
        }

        /// <summary>
        /// Returns one linked category ID, or 0 when the product has none. TOP 1 without ORDER BY
        /// means that, when several categories are linked, which one is returned is not fixed.
        /// </summary>
        private int LoadCategoryId()
        {
            int return_value = 0;
            SqlParameter[] parameters = {new SqlParameter("ProductId", ID)};

            const string strSql = "SELECT TOP 1 category_id FROM SHOP_PRODUCT_CATEGORY WHERE product_id = @ProductId ";

            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql, parameters))
            {
                if (dr.Read())
                {
                    return_value = DBTools.ToInt32(dr["category_id"]);
                }
            }

            return return_value;
        }

		/// <summary>
		/// Does not remove the row: it sets status 99 and saves, so the whole object, including its
		/// descriptions, is written again.
		/// </summary>
		public void Delete()
		{
            this.Status = 99;
            this.Save();
		}

        /// <summary>
        /// Moves the product one place up in its pool by swapping it with its neighbour. For
        /// example, at position 3 the product now at 2 is set to 3 and this object becomes 2. Only
        /// the neighbour's row is written here; this product's new position stays in memory until
        /// Save. At position 1 or below nothing happens.
        /// </summary>
        public void DecreasePosition()
        {


            if (this.PoolPosition > 1)
            {
                SqlParameter[] parameters = new SqlParameter[3];

                parameters[0] = new SqlParameter("@poolPositionNew", SqlDbType.Int);
                parameters[0].Value = this.PoolPosition;

                parameters[1] = new SqlParameter("@poolPositionOld", SqlDbType.Int);
                parameters[1].Value = (PoolPosition - 1);

                parameters[2] = new SqlParameter("@poolNr", SqlDbType.Int);
                parameters[2].Value = this.PoolNr;
                
                string strSql = "Update SHOP_PRODUCT Set PoolPosition = @PoolPositionNew Where poolNr= @poolNr and poolPosition=@poolPositionOld";
                SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, strSql, parameters);  

                this.PoolPosition = this.PoolPosition - 1;   
            }
        }

        /// <summary>
        /// Reads linked image objects only when the ShopImageList setting is not empty; otherwise
        /// the cache holds an empty collection. Each obj_id is added both as text and as an
        /// integer.
        /// </summary>
        private void LoadImages()
        {
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("ShopImageList") != "")
            {
                SqlParameter[] parameters = {new SqlParameter("ProductId", ID)};
                string strSql = "SELECT obj_id FROM SHOP_PRODUCT_IMAGE WHERE product_id = @ProductId ";
                using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql, parameters))
                {
                    this.mImages = new Images();
                    while (dr.Read())
                    {
                        this.mImages.Add(dr["obj_id"].ToString(),Convert.ToInt32(dr["obj_id"].ToString()));
                    }
                }
            }
            else
            {
                mImages = new Images();
            }
        }

        /// <summary>
        /// Follows the same pattern as LoadImages, for SHOP_PRODUCT_FILE under the ShopFileList
        /// setting. The collection is created first, so it is empty when the setting is empty.
        /// </summary>
        private void LoadFiles()
        {
            this.mFiles = new Files();
            if (Renmenex.ContentUpdate.Utility.GetSettingValue("ShopFileList") != "")
            {
                SqlParameter[] parameters = { new SqlParameter("ProductId", ID) };
                const string strSql = "SELECT obj_id FROM SHOP_PRODUCT_FILE WHERE product_id = @ProductId ";
                using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, strSql, parameters))
                {
                    while (dr.Read())
                    {
                        this.mFiles.Add(dr["obj_id"].ToString(), Convert.ToInt32(dr["obj_id"].ToString()));
                    }
                }
            }
        }

        /// <summary>
        /// Inserts the link and then reloads the image cache so Images includes it at once.
        /// </summary>
        public void AddImage(int imageobj_id)
        {
            SqlParameter[] parameters = { new SqlParameter("@prodid", SqlDbType.Int), new SqlParameter("@imageid", SqlDbType.Int) };
            parameters[0].Value = ID;
            parameters[1].Value = imageobj_id;

            const string strSql = "Insert into SHOP_PRODUCT_IMAGE (product_id, obj_id) Values (@prodid, @imageid)";
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, strSql, parameters);
            this.LoadImages();
        }

        /// <summary>
        /// Inserts the link only; Files reads again on every access, so no reload is needed here.
        /// </summary>
        public void AddFile(int fileobj_id)
        {
            SqlParameter[] parameters = { new SqlParameter("@prodid", SqlDbType.Int), new SqlParameter("@fileid", SqlDbType.Int) };
            parameters[0].Value = ID;
            parameters[1].Value = fileobj_id;

            const string strSql = "Insert into SHOP_PRODUCT_FILE (product_id, obj_id) Values (@prodid, @fileid)";
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, strSql, parameters);
        }
	} //ende class
} //ende namespace
