/*
 * Provides the shop's data-access classes. Each builds parameterised SQL through SqlHelper against
 * the connection string in DBTools.DSN, and converts column values with the DBTools helpers, which
 * map DBNull to 0, false or an empty string. Category loads a category's name and text per
 * language, lazily loads its child lists and parent from SHOP_CATEGORY and SHOP_CATEGORYRELATION,
 * and writes back through a stored procedure. CurrencyConverter caches an exchange rate: today's
 * stored rate first, else a web-service rate, else the latest stored one. Customer extends a
 * contact with queries for its orders and purchased order lines, and these queries run again on
 * every property read.
 */
using System;
using System.Data.SqlClient;
using System.Data;
using Microsoft.ApplicationBlocks.Data;
using System.Collections.Generic;
using System.Configuration;
using Renmenex.ContentUpdate;
namespace Renmenex.Shop
{
    /// <summary>
    /// Properties backed by the m-fields load from the database on first read, and a null field
    /// means not yet loaded. Assigning a value through a setter therefore suppresses that query,
    /// and the assigned value is returned from then on.
    /// </summary>
    public class Category
    {
        private Categories mCategories;
        private Category mParentCategory;
        private Categories mCategoriesWithProducts;
        private string mText;

        /// <summary>
        /// New categories start in the default language. Set LanguageID before reading Text,
        /// Categories or ParentCategory, because every one of their queries filters by it.
        /// </summary>
        public Category()
        {
            LanguageID = UtilCommon.GetDefaultLanguage();
        }
        
        public string Name {get;set;}
        public int ID {get; set;}
        public int Level { get; set; }
        public int LanguageID {get;set;}
        public int Status {get;set;}
        public string Text
        {
            get
            {
                // The field is set to an empty string before the query runs. A category with no
                // text row for this language therefore returns "" and is not queried again on the
                // next read.
                if(mText == null)
                {
                    mText = "";

                    SqlParameter[] sqlParameterArray = { 
                        new SqlParameter("Id", ID),
                        new SqlParameter("LanguageId", LanguageID)
                    };

                    using(SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "SELECT SHOP_CATEGORY.text " +
                            "FROM SHOP_CATEGORY " +
                            "WHERE (SHOP_CATEGORY.category_id = @Id) " +
                                "AND (SHOP_CATEGORY.language_id = @LanguageId)", sqlParameterArray))
                    {
                        if(data.Read())
                        {
                            mText = DBTools.ToString(data["text"]);
                        }
                    }
                }
                return mText;
            }
            set
            {
                mText = value;
            }
        }

        /// <summary>
        /// Fills ID and Name from the row for this ID and language. It then fills Level, Status and
        /// the parent from the relation row in which this category is the child. If either query
        /// finds no row, the matching properties keep their current values.
        /// </summary>
        public void Load()
        {
            SqlParameter[] sqlParameterArray = { 
                new SqlParameter("Id", ID),
                new SqlParameter("LanguageId", LanguageID)
            };

            using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "SELECT SHOP_CATEGORY.name, " +
                    "SHOP_CATEGORY.text, SHOP_CATEGORY.category_id " +
                    "FROM SHOP_CATEGORY " +
                    "WHERE (SHOP_CATEGORY.category_id = @Id) " +
                        "AND (SHOP_CATEGORY.language_id = @LanguageId)", sqlParameterArray))
            {
                if (data.Read())
                {
                    this.ID = DBTools.ToInt32(data["category_id"]);
                    this.Name = DBTools.ToString(data["name"]);
                }
            }

            // Only the ID parameter is reused, because this query filters by child ID alone.
            using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "select [level], status, category_id from SHOP_CATEGORYRELATION where childcategory_id= @Id ", new SqlParameter[]{sqlParameterArray[0]}))
            {
                try
                {
                    if(data.Read())
                    {
                        this.Level = DBTools.ToInt32(data["level"]);
                        Status = DBTools.ToInt32(data["status"]);
                        // Parent IDs of 0 or 1 are not loaded here, so unless ParentCategory was
                        // set earlier, a later read of it falls back to loadParentCategory. A
                        // larger ID calls Load on the parent, which recurses up the chain until it
                        // meets a parent ID of 1 or less.
                        if(DBTools.ToInt32(data["category_id"]) > 1)
                        {
                            Category cat = new Category();
                            cat.ID = DBTools.ToInt32(data["category_id"]);
                            cat.LanguageID = this.LanguageID;
                            cat.Load();
                            ParentCategory = cat;
                        }
                    }
                }
                catch (Exception)
                {
                    // Hier muss nichts passieren
                }
            }
        }

        public Categories Categories 
        {
            get 
            {
                // The collection is created before LoadCategories runs because that method adds
                // straight into mCategories, and the same holds for CategoriesWithProducts below.
                if (mCategories == null)
                {
                    mCategories = new Categories();
                    LoadCategories();
                }
                return mCategories;
            }
            set
            {
                mCategories = value;
            }
        }

        public Categories CategoriesWithProducts
        {
            get
            {
                if(mCategoriesWithProducts == null)
                {
                    mCategoriesWithProducts = new Categories();
                    LoadCategoriesWithProducts();
                }
                return mCategoriesWithProducts;
            }
            set
            {
                mCategoriesWithProducts = value;
            }
        }

        public Category ParentCategory { 
            get
            {
                if(mParentCategory == null)
                {
                    loadParentCategory();
                }
                return mParentCategory; 
            }
            set
            {
                mParentCategory = value;
            }
        }
        /// <summary>
        /// Lists the direct children that are not marked 99 and hold at least one product with
        /// status 3 whose activedate and expiredate bracket the current server time. The list is
        /// ordered by position. Children get this category's language but no Text, so each child's
        /// Text loads lazily when read.
        /// </summary>
        private void LoadCategoriesWithProducts()
        {
                List<SqlParameter> sqlParameters = new List<SqlParameter>{
                   new SqlParameter("Id", ID),
                   new SqlParameter("LanguageId", LanguageID)
                   };

                using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text,
                   "SELECT SHOP_CATEGORY.name, SHOP_CATEGORY.text, SHOP_CATEGORY.category_id,SHOP_CATEGORYRELATION.Status,  SHOP_CATEGORYRELATION.level " +
                        "FROM SHOP_CATEGORY INNER JOIN\r\n           " +
                        "SHOP_CATEGORYRELATION ON SHOP_CATEGORY.category_id = SHOP_CATEGORYRELATION.childcategory_id\r\n\t\t" +
                        "WHERE (SHOP_CATEGORYRELATION.category_id = @Id) AND (SHOP_CATEGORY.language_id = @LanguageId) AND SHOP_CATEGORYRELATION.status <> 99  \r\n            " +
                        "and SHOP_CATEGORY.category_id in \r\n            " +
                            "(\r\n            " +
                                "Select category_id from Shop_Product_Category inner join Shop_Product on Shop_Product_Category.product_id=Shop_Product.product_id where Shop_Product.status = 3 and activedate < getdate() and expiredate > getdate()\r\n            " +
                                ")  Order By position", sqlParameters.ToArray()))
                {
                    while (data.Read())
                    {
                        Category cat = new Category();
                        cat.ID = DBTools.ToInt32(data["category_id"]);
                        cat.Name = DBTools.ToString(data["name"]);
                        cat.Level = DBTools.ToInt32(data["level"]);
                        cat.Status = DBTools.ToInt32(data["status"]);
                        cat.LanguageID = this.LanguageID;
                        mCategoriesWithProducts.Add(cat);
                    }
                }

        }

        public void Save()
        {
            // Reading ParentCategory and Text here can trigger their lazy loads: an unset parent
            // is looked up in the relation table, and unread text is fetched and saved back
            // unchanged. Level is derived from the parent, so a parent at level 2 gives @level 3.
            // With no parent found, @parentID is 0 and @level is 1.
            SqlParameter[] sqlParameterArray = { 
                new SqlParameter("@category_id", System.Data.SqlDbType.Int){Direction = System.Data.ParameterDirection.InputOutput, Value=this.ID},
                new SqlParameter("@bezeichnung", System.Data.SqlDbType.NVarChar, 100){Value = this.Name},
                new SqlParameter("@language", System.Data.SqlDbType.Int){Value = this.LanguageID},
                new SqlParameter("@parentID", System.Data.SqlDbType.Int){Value = this.ParentCategory != null ? ParentCategory.ID : 0},
                new SqlParameter("@status", System.Data.SqlDbType.Int){Value=this.Status},
                new SqlParameter("@level", System.Data.SqlDbType.Int){Value=this.ParentCategory != null ? ParentCategory.Level + 1 : 1},
                new SqlParameter("@text", System.Data.SqlDbType.Text){Value = this.Text}              
            };
            SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure, "SHOP_SaveCategoryText", sqlParameterArray);
            this.ID = Convert.ToInt32(sqlParameterArray[0].Value);
        }

        /// <summary>
        /// Fills mCategories with the direct children whose relation is not marked 99, sorted by
        /// name. Each child carries the relation's level and status and this category's language.
        /// </summary>
        private void LoadCategories()
        {
            SqlParameter[] sqlParameterArray = { 
                new SqlParameter("Id", ID),
                new SqlParameter("LanguageId", LanguageID)
            };

            using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "SELECT SHOP_CATEGORY.name, SHOP_CATEGORY.text, SHOP_CATEGORY.category_id,SHOP_CATEGORYRELATION.Status,  SHOP_CATEGORYRELATION.level " +
                    "FROM SHOP_CATEGORY INNER JOIN\r\n           " +
                    "SHOP_CATEGORYRELATION ON SHOP_CATEGORY.category_id = SHOP_CATEGORYRELATION.childcategory_id\r\n\t\t" +
                    "WHERE (SHOP_CATEGORYRELATION.category_id = @Id) AND (SHOP_CATEGORY.language_id = @LanguageId) AND SHOP_CATEGORYRELATION.status <> 99  Order By SHOP_CATEGORY.name", sqlParameterArray))
            {
                while (data.Read())
                {
                    Category cat = new Category();
                    cat.ID = DBTools.ToInt32(data["category_id"]);
                    cat.Name = DBTools.ToString(data["name"]);
                    cat.Level = DBTools.ToInt32(data["level"]);
                    cat.Status = DBTools.ToInt32(data["status"]);
                    cat.LanguageID = this.LanguageID;
                    this.mCategories.Add(cat);
                }
            }
        }

        /// <summary>
        /// Builds the parent from the relation row in which this category is the child. The
        /// parent's level is the child's relation level minus one, so a child at level 3 yields a
        /// parent at level 2. If no row is found, mParentCategory stays null and the next read of
        /// ParentCategory queries again.
        /// </summary>
        private void loadParentCategory()
        {
            SqlParameter[] sqlParameterArray = { 
                new SqlParameter("Id", ID),
                new SqlParameter("LanguageId", LanguageID)
            };

            using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, "SELECT SHOP_CATEGORY.name, SHOP_CATEGORY.text, SHOP_CATEGORY.category_id,  (SHOP_CATEGORYRELATION.level -1) as Level " +
                    "FROM SHOP_CATEGORY INNER JOIN SHOP_CATEGORYRELATION ON SHOP_CATEGORY.category_id = SHOP_CATEGORYRELATION.category_id " +
                    "WHERE (SHOP_CATEGORYRELATION.childcategory_id = @Id) AND (SHOP_CATEGORY.language_id = @LanguageId)", sqlParameterArray))
            {
                if (data.Read())
                {
                    mParentCategory = new Category();
                    mParentCategory.ID = DBTools.ToInt32(data["category_id"]);
                    mParentCategory.Name = DBTools.ToString(data["name"]);
                    mParentCategory.Level = DBTools.ToInt32(data["level"]);
                    mParentCategory.LanguageID = this.LanguageID;
                }
            }
        }
        /// <summary>
        /// Marks the category with status 99 and saves it; the child-list queries in this class
        /// skip relation rows that have this status.
        /// </summary>
        public void Delete()
        {
            this.Status = 99;
            Save();
        }
    }
    /// <summary>
    /// Converts amounts using a rate between two currency IDs, cached per instance. Set both IDs
    /// before the first read of Rate, because changing them later does not reset the cached value.
    /// </summary>
    public class CurrencyConverter
    {
        private int mSourceCurrencyId = 1; // CHF
        private int mTargetCurrencyId = 2; // EUR
        /// <summary>
        /// Zero means no rate is cached yet, so a looked-up rate of zero is never kept and is
        /// fetched again on each read.
        /// </summary>
        private double mRate = 0;

        public int SourceCurrencyID
        {
            get
            {
                return this.mSourceCurrencyId;
            }
            set
            {
                this.mSourceCurrencyId = value;
            }
        }

        public int TargetCurrencyID
        {
            get
            {
                return this.mTargetCurrencyId;
            }

            set
            {
                this.mTargetCurrencyId = value;
            }
        }

        public double Rate
        {
            get
            {
                // Lookup order: first today's stored rate; then, for the 1→2 pair only, the web
                // service, whose rate is saved as today's; otherwise the most recent stored rate
                // of any date. If every step yields 0, mRate stays 0 and the next read repeats all
                // the queries.
                if (this.mRate == 0)
                {
                    SqlParameter[] sqlParameterArray = { 
                        new SqlParameter("SourceId", this.mSourceCurrencyId),
                        new SqlParameter("TargetId", this.mTargetCurrencyId)
                    };

                    // A DATEDIFF in days of 0 matches only rows dated on the current server day.
                    mRate = DBTools.ToDouble(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "Select Top 1 Rate " +
                        "From SHOP_EXCHANGERATE " +
                        "WHERE sourceCurrency_id = @SourceId AND targetCurrency_id= @TargetId AND " +
                        "(DATEDIFF([day], [date], GETDATE()) = 0) ", sqlParameterArray)
                        );

                    if(mRate == 0 && this.mSourceCurrencyId == 1 && this.mTargetCurrencyId == 2)
                    {
                        // The service always asks for CHF to EUR, so it is only used when the
                        // source and target IDs are that pair.
                        getRateFromService();
                        saveRate();
                    }

                    if(mRate == 0)
                    {
                        mRate = DBTools.ToDouble(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "Select Top 1 Rate " +
                        "From SHOP_EXCHANGERATE " +
                        "WHERE sourceCurrency_id = @SourceId AND targetCurrency_id= @TargetId " +
                        "ORDER BY [date] DESC ", sqlParameterArray)
                        );
                    
                        // The older rate is inserted again with today's date, so later lookups
                        // today stop at the first query.
                        saveRate();
                    }
                }
    
                return mRate;
            }

            set
            {
                mRate = value;
            }
        }

        /// <summary>
        /// Multiplies the amount by Rate, which loads the rate on first use. For example, 200 at a
        /// rate of 0.9 gives 180, and if no rate was found the result is 0.
        /// </summary>
        public double Convert(double amount)
        {
            return amount * this.Rate;
        }

        /// <summary>
        /// Calls the service with a 500 ms timeout; any failure is swallowed and leaves mRate
        /// unchanged. Because this method is public, calling it directly replaces the cached rate
        /// whatever the configured IDs are.
        /// </summary>
        public void getRateFromService()
        {
            net.webservicex.www.CurrencyConvertor converter = new net.webservicex.www.CurrencyConvertor();
            converter.Timeout = 500;
            try
            {
                this.mRate = converter.ConversionRate(net.webservicex.www.Currency.CHF, net.webservicex.www.Currency.EUR);
            }
            catch
            {
            }
        }

        /// <summary>
        /// Inserts the current rate stamped with GETDATE(); a zero rate is never stored.
        /// </summary>
        private void saveRate()
        {
            if (this.mRate != 0)
            {
                SqlParameter[] sqlParameterArray = { 
                        new SqlParameter("SourceId", this.mSourceCurrencyId),
                        new SqlParameter("TargetId", this.mTargetCurrencyId),
                        new SqlParameter("Rate", this.mRate)
                    };
                SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "INSERT INTO SHOP_EXCHANGERATE " +
                        "(sourceCurrency_id, targetCurrency_id, " +
                        "rate, [date]) VALUES " +
                        " (@SourceId, @TargetId, @Rate, GETDATE())", sqlParameterArray);
            }
        }

    }

    /// <summary>
    /// The filter properties are read at query time, so set MaxOrders, MaxProducts and OrderStatus
    /// before reading Orders or OrderProducts.
    /// </summary>
    public class Customer : Contact.Contact
    {
        public Order OpenOrder;
        
        public Customer()
        {
            this.DescriptionOutputLanguage = 0;
            this.MaxProducts = 0;
            this.OrderStatus = 0;
            this.MaxOrders = 0;
        }

        public int DescriptionOutputLanguage { get; set; }
        public int MaxOrders { get; set; }
        public int MaxProducts { get; set; }
        public int OrderStatus { get; set; }
     
        /// <summary>
        /// Nothing is cached: every read runs a new query and returns a new collection.
        /// </summary>
        public Orders Orders
        {
            get
            {
                return LoadOrders();
            }
        }

        public OrderProducts OrderProducts
        {
            get
            {
                return LoadOrderProducts();
            }
        }

        /// <summary>
        /// Builds the SQL text from the filters. MaxOrders 5 with OrderStatus 2 gives "SELECT TOP 5
        /// …" plus a status condition, with the newest order ID first; a value of zero or below
        /// drops that filter. Only the integer count is concatenated into the text, while the
        /// status goes in as a parameter. The join with NL_CONTACT keeps only orders whose contact
        /// row exists.
        /// </summary>
        private Orders LoadOrders()
        {
            string maxOrders = "";
            string orderStatus = "";

            List<SqlParameter> sqlParameters = new List<SqlParameter>{
                new SqlParameter("ContactId", this.ContactID)
            };

            if(this.MaxOrders > 0)
            {
                maxOrders = " TOP " + this.MaxOrders;
            }

            if(OrderStatus > 0)
            {
                orderStatus = " AND (SHOP_ORDER.status = @OrderStatus)";
                sqlParameters.Add(new SqlParameter("OrderStatus", OrderStatus));
            }
            
            string sqlStatement = "SELECT " + maxOrders + " SHOP_ORDER.order_id " +
                    "FROM SHOP_ORDER INNER JOIN " +
                        "NL_CONTACT ON SHOP_ORDER.contact_id = NL_CONTACT.contact_id " +
                    "WHERE (SHOP_ORDER.contact_id = @ContactId ) " + orderStatus + "  ORDER BY SHOP_ORDER.order_id DESC";
            
            Orders retVal = new Orders();
            using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sqlStatement, sqlParameters.ToArray()))
            {
                while (data.Read())
                {
                    // Each Order is built from its ID and the customer's language only.
                    Order order = new Order(DBTools.ToInt32(data["order_id"])){LanguageID = Convert.ToInt32(this.LanguageID)};
                    retVal.Add(order);
                }
            }

            return retVal;
        }
        /// <summary>
        /// Lists order lines with status 2 or 3 across all of this contact's orders, newest order
        /// first, capped by MaxProducts when it is positive. Descriptions use
        /// DescriptionOutputLanguage, which defaults to 0, not LanguageID.
        /// </summary>
        private OrderProducts LoadOrderProducts()
        {
            string maxProducts = "";

            if (MaxProducts > 0)
            {
                maxProducts = " TOP " + MaxProducts;
            }

            // LISTING DER VOM BENUTZER GEKAUFTEN PRODUKTE
            OrderProducts retVal = new OrderProducts();

            string sqlStatement = "SELECT " + maxProducts + " order_product_id, SHOP_ORDER_PRODUCT.product_id, SHOP_PRODUCT.productNr, SHOP_ORDER_PRODUCT.order_id, quantity, SHOP_ORDER_PRODUCT.price, SHOP_ORDER_PRODUCT.total, SHOP_ORDER_PRODUCT.taxtotal, SHOP_ORDER_PRODUCT.serial, SHOP_ORDER_PRODUCT.licence, SHOP_ORDER_PRODUCT.comment, SHOP_ORDER_PRODUCT.attribute, SHOP_ORDER_PRODUCT.attribute2, " +
                    "SHOP_ORDER_PRODUCT.attribute3, SHOP_ORDER_PRODUCT.status " +
                    "FROM SHOP_ORDER INNER JOIN " +
                    "SHOP_ORDER_PRODUCT ON SHOP_ORDER.order_id = SHOP_ORDER_PRODUCT.order_id inner join SHOP_PRODUCT on SHOP_ORDER_PRODUCT.product_id = SHOP_PRODUCT.product_id " +
                    "WHERE (SHOP_ORDER_PRODUCT.status = 3 OR " +
                    " SHOP_ORDER_PRODUCT.status = 2) AND SHOP_ORDER.contact_id = @ContactId ORDER BY SHOP_ORDER_PRODUCT.order_id DESC " ;

            using (SqlDataReader data = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sqlStatement, new SqlParameter("ContactId", this.ContactID)))
            {
                while (data.Read())
                {
                    OrderProduct orderProduct = new OrderProduct(){ID = DBTools.ToInt32(data["order_product_id"]), LanguageID = DescriptionOutputLanguage, ProductID = DBTools.ToInt32(data["product_id"]), OrderID = DBTools.ToInt32(data["order_id"])};
                    // Load runs before the assignments below, so the values stored on the order
                    // line override whatever Load sets for these same properties: quantity,
                    // prices, serial, licence, comment, status, attributes and product number.
                    orderProduct.Load();
                    orderProduct.Quantity = DBTools.ToInt32(data["quantity"]);
                    orderProduct.Price = DBTools.ToDouble(data["price"]);
                    orderProduct.Total = DBTools.ToDouble(data["total"]);
                    orderProduct.TotalInclTax = DBTools.ToDouble(data["taxtotal"]);
                    orderProduct.Serial = DBTools.ToString(data["serial"]);
                    orderProduct.Licence = DBTools.ToString(data["licence"]);
                    orderProduct.Comment = DBTools.ToString(data["comment"]);
                    orderProduct.Status = DBTools.ToInt32(data["status"]);
                    orderProduct.Attribute = DBTools.ToString(data["attribute"]);
                    orderProduct.Attribute2 = DBTools.ToString(data["attribute2"]);
                    orderProduct.Attribute3 = DBTools.ToString(data["attribute3"]);
					orderProduct.ProductNr = DBTools.ToString(data["productNr"]);
                    retVal.Add(orderProduct);
                }
            }
            return retVal;
        }
    }

    /// <summary>
    /// Static conversion helpers for reader values. DBNull becomes 0, false or an empty string, and
    /// every other value goes through Convert, so malformed values still throw.
    /// </summary>
    public class DBTools
    {
        /// <summary>
        /// The value is read from appSettings on every access, so a missing DSN key yields null.
        /// </summary>
        public static string DSN { get { return System.Configuration.ConfigurationManager.AppSettings["DSN"]; } }

        /// <summary>
        /// Turns an empty string into DBNull for a nullable int column. Any other text goes through
        /// Convert.ToInt32, so "12" gives 12 and "x" throws.
        /// </summary>
        public static object ConvToDBInt(string txtvalue)
        {
            if (txtvalue != "")
            {
                return Convert.ToInt32(txtvalue);
            }
            else
                return DBNull.Value;
        }
        public static int ToInt32(object source)
        {
            if (source is DBNull)
                return 0;
            else
                return Convert.ToInt32(source);
        }

        public static Int64 ToInt64(object source)
        {
            if (source is DBNull)
                return 0;
            else
                return Convert.ToInt64(source);
        }

        public static double ToDouble(object source)
        {
            if (source is DBNull)
                return 0;
            else
                return Convert.ToDouble(source);
        }
        /// <summary>
        /// Unlike the numeric helpers, this one also maps null to an empty string.
        /// </summary>
        public static string ToString(object source)
        {
            if (source is DBNull || source == null)
                return "";
            else
                return source.ToString();
        }
        public static bool ToBoolean(object source)
        {
            if (source is DBNull)
                return false;
            else
                return Convert.ToBoolean(source);
        }
        public static decimal ToDecimal(object source)
        {
            if (source is DBNull)
                return 0;
            else
                return Convert.ToDecimal(source);

        }
        /// <summary>
        /// Parses the value's text form using the current culture. Anything unparseable, including
        /// DBNull, whose text is empty, yields the current time instead of an error.
        /// </summary>
        public static DateTime ToDateTime(object source)
        {
			DateTime result;
            if(DateTime.TryParse(source.ToString(),out result))
                return result;
			else return DateTime.Now;
        }

        /// <summary>
        /// Null and DBNull give an empty string rather than the current time that ToDateTime would
        /// format.
        /// </summary>
        public static string ToDateTimeString(object source, string format)
        {
            if (source == null || source is DBNull)
                return "";
            else
                return ToDateTime(source).ToString(format);
        }
    }
}
