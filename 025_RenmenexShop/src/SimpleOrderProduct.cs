namespace Renmenex.Shop
{
    #region Imports

    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using Microsoft.ApplicationBlocks.Data;

    #endregion

    /// <summary>
    /// Descrizione di riepilogo per SimpleOrderProduct
    /// </summary>
    [Serializable]
    public class SimpleOrderProduct
    {
        #region Private Constants

        /// <summary>
        /// Size of the _serial field.
        /// </summary>
        private const int SerialMax = 49;

        /// <summary>
        /// Column size for the _comment field.
        /// </summary>
        private const int CommentMax = 254;

        /// <summary>
        /// Column size for the _productName field.
        /// </summary>
        private const int ProductNameMax = 254;

        /// <summary>
        /// Maximum length TaxPercentage is cut to before it is written to the attribute2 column by
        /// Update and Insert.
        /// </summary>
        private const int TaxPercentageMax = 254;
        /// <summary>
        /// Maximum length ProductPriceText is cut to before it is written to the attribute3 column.
        /// </summary>
        private const int ProductPriceTextMax = 254;
        #endregion

        #region Public Constants

        /// <summary>
        /// C# format string to use for money formatting.
        /// </summary>
        public const string MoneyFormatToUse = "###,###,##0.00";

        /// <summary>
        /// C# format string to use for money formatting.
        /// </summary>
        public const string TaxtFormatToUse = "###,###,###.0";

        #endregion

        #region Public Properties

        // ################################################################
        /// <summary>
        /// Nullable integer field property with sets the value.
        /// </summary>
        // ################################################################
        public int? Id
        {
            // Null or zero means the line item has not been inserted yet; Save uses this to choose
            // between Insert and Update.
            get;
            set;
        }
        //end Id

        // ################################################################
        /// <summary>
        /// Property for _orderId.
        // ################################################################
        public int OrderId
        {
            get;
            set;
        }
        //end OrderId

        // ################################################################
        /// <summary>
        /// Property for _quantity.
        // ################################################################
        public int Quantity
        {
            get;
            set;
        }
        //end Quantity

        // ################################################################
        /// <summary>
        /// Property for _serial.
        // ################################################################
        public string Serial
        {
            get;
            set;
        }
        //end Serial

        // ################################################################
        /// <summary>
        /// Property for _comment.
        // ################################################################
        public string Comment
        {
            get;
            set;
        }
        //end Comment

        // ################################################################
        /// <summary>
        /// Property for _productName.
        // ################################################################
        public string ProductName
        {
            get;
            set;
        }
        //end ProductName

        /// <summary>
        /// Gets or sets the tax percentage.
        /// </summary>
        /// <value>The tax percentage.</value>
        public string TaxPercentage
        {
            get;
            set;
        }

        // ################################################################
        private int? _ProductId = null;
        /// <summary>
        /// Nullable integer field property. Sets the value to the object and a flag to indicate it is set.
        /// </summary>
        // ################################################################
        public int? ProductId
        {
            // Null here is written as -1 by both Insert and Update.
            get { return _ProductId; }
            set { _ProductId = value; }
        }
        //end ProductId

        /// <summary>
        /// Gets or sets the product price text.
        /// </summary>
        /// <value>The product price text.</value>
        public string ProductPriceText
        {
            get;
            set;
        }

        // ################################################################
        /// <summary>
        /// Property for _price.
        // ################################################################
        public double Price
        {
            get;
            set;
        }
        /// <summary>
        /// Gets the formatted value of the price
        /// using the C# format.
        /// </summary>
        public string FormattedPrice
        {
            // With MoneyFormatToUse, 1234567.5 becomes "1,234,567.50" under a culture using comma
            // grouping; the separators follow the current thread culture.
            get { return Price.ToString(MoneyFormatToUse); }
        }

        // ################################################################
        /// <summary>
        /// Property for _totalBeforeDiscount.
        /// </summary>
        /// <value>The total before discount.</value>
        // ################################################################
        public double TotalBeforeDiscount
        {
            get;
            set;
        }
        //end TotalBeforeDiscount

        // ################################################################
        /// <summary>
        /// Property for _discountQuantityPercentage.
        /// </summary>
        /// <value>The discount quantity percentage.</value>
        // ################################################################
        public double DiscountQuantityPercentage
        {
            get;
            set;
        }
        //end DiscountQuantityPercentage

        // ################################################################
        /// <summary>
        /// Property for _discountQuantityTotal.
        /// </summary>
        // ################################################################
        public double DiscountQuantityTotal
        {
            get;
            set;
        }
        //end DiscountQuantityTotal

        // ################################################################
        /// <summary>
        /// Property for _discountPeriodPercentage.
        /// </summary>
        // ################################################################
        public double DiscountPeriodPercentage
        {
            get;
            set;
        }
        //end DiscountPeriodPercentage

        // ################################################################
        /// <summary>
        /// Property for _discountPeriodTotal.
        /// </summary>
        // ################################################################
        public double DiscountPeriodTotal
        {
            get;
            set;
        }

        // ################################################################
        /// <summary>
        /// Property for _total.
        // ################################################################
        public double Total
        {
            get;
            set;
        }
        /// <summary>
        /// Gets the formatted value of the now decimal _total field using the
        /// C# format.
        // ################################################################
        public string FormattedTotal
        {
            get { return Total.ToString(MoneyFormatToUse); }
        }

        // ################################################################
        /// <summary>
        /// Property for _taxtotal.
        // ################################################################
        public double TaxTotal
        {
            get;
            set;
        }
        /// <summary>
        /// Gets the formatted value of the now decimal _taxtotal field using
        /// the C# format.
        // ################################################################
        public string FormattedTaxTotal
        {
            get { return TaxTotal.ToString(MoneyFormatToUse); }
        }

        #region Formatted Values

        /// <summary>
        /// Gets the formatted discount quantity total.
        /// </summary>
        /// <value>The formatted discount quantity total.</value>
        public string FormattedDiscountQuantityTotal
        {
            get { return DiscountQuantityTotal.ToString(MoneyFormatToUse); }
        }

        /// <summary>
        /// Gets the formatted discount period total.
        /// </summary>
        /// <value>The formatted discount period total.</value>
        public string FormattedDiscountPeriodTotal
        {
            get { return DiscountPeriodTotal.ToString(MoneyFormatToUse); }
        }

        #endregion

        /// <summary>
        /// Gets or sets a value indicating whether [applied category discount].
        /// </summary>
        /// <value>
        /// <c>true</c> if [applied category discount]; otherwise, <c>false</c>.
        /// </value>
        public bool AppliedCategoryDiscount { get; set; }

        #endregion

        #region Public Methods

        /// <summary>
        /// A new line item starts with order 0; callers that save it are expected to set OrderId
        /// first, or use the overload of SaveListOfSimpleOrderProducts that takes an order id.
        /// </summary>
        public SimpleOrderProduct()
        {
            OrderId = 0;
        }


        public SimpleOrderProduct(int orderId)
        {
            OrderId = orderId;
        }

        // ################################################################
        // ################################################################
        /// <summary>
        /// Saves the values of this class to the database, updating an
        /// existing row or inserting a new one.
        /// </summary>
        // ################################################################
        public void Save()
        {

            // Any Id that is null, zero or negative is treated as a new row, so a row loaded with
            // order_product_id 0 would be inserted again rather than updated.
            if (Id.HasValue && Id.Value > 0) { 
                Update(); 
            } else {
                Insert(); 
            }
        }
        //end Save

        // ################################################################
        // ################################################################
        /// <summary>
        /// This method is called from the Save method and Updates the values of
        /// this class to the database.
        /// </summary>
        // ################################################################
        private void Update() {
        // Status is always written as 1 here and in Insert; no property of this class controls it.
        // The text fields are trimmed to their column sizes so longer input does not make the
        // command fail.
        SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, @"UPDATE SHOP_ORDER_PRODUCT SET product_id = @ProductId, order_id=@OrderId, quantity=@Quantity, price=@Price,
												total=@Total, taxtotal=@TaxTotal, TotalBeforeDiscount = @TotalBeforeDiscount, DiscountQuantityPercentage=@DiscountQuantityPercentage, DiscountQuantityTotal=@DiscountQuantityTotal, DiscountPeriodPercentage=@DiscountPeriodPercentage, DiscountPeriodTotal=@DiscountPeriodTotal, serial= @Serial, comment=@Comment, attribute=@ProductName, status=@Status, attribute2 = @TaxPercentage, attribute3 = @ProductPriceText, AppliedCategoryDiscount = @AppliedCategoryDiscount
										WHERE  order_product_id = @Id", new SqlParameter("Id", Id),
                                         new SqlParameter("ProductId", (this.ProductId != null ? this.ProductId.Value : -1)),
                                         new SqlParameter("OrderId", OrderId),
                                         new SqlParameter("Quantity", Quantity),
                                         new SqlParameter("Price", Price),
                                         new SqlParameter("Total", Total),
                                         new SqlParameter("TaxTotal", TaxTotal),
                                         new SqlParameter("TotalBeforeDiscount", TotalBeforeDiscount),
                                         new SqlParameter("DiscountQuantityPercentage", DiscountQuantityPercentage),
                                         new SqlParameter("DiscountQuantityTotal", DiscountQuantityTotal),
                                         new SqlParameter("DiscountPeriodPercentage", DiscountPeriodPercentage),
                                         new SqlParameter("DiscountPeriodTotal", DiscountPeriodTotal),
                                         new SqlParameter("Serial", Helper.ReduceTrim(this.Serial, SerialMax)),
                                         new SqlParameter("Comment", Helper.ReduceTrim(this.Comment, CommentMax)),
                                         new SqlParameter("ProductName", Helper.ReduceTrim(this.ProductName,
                                         ProductNameMax)),
                                         new SqlParameter("ProductPriceText", Helper.ReduceTrim(this.ProductPriceText, ProductPriceTextMax)),
                                         new SqlParameter("Status", 1), 
                                         new SqlParameter("TaxPercentage", Helper.ReduceTrim(TaxPercentage, TaxPercentageMax)), 
                                         new SqlParameter("AppliedCategoryDiscount", AppliedCategoryDiscount));

    }
        //end Update

        // ################################################################
        // ################################################################
        /// <summary>
        /// This method is called from the Save method and inserts the values of 
        /// this class to the database.
        /// </summary>
        // ################################################################
        private void Insert() { 
            // The batch returns @@identity, which is the last identity value in the session and
            // can come from a trigger's insert rather than this row.
            object scalar = SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, @"
                    INSERT INTO SHOP_ORDER_PRODUCT
                      (
                        product_id,order_id,quantity,price,total,taxtotal,TotalBeforeDiscount,DiscountQuantityPercentage,DiscountQuantityTotal,DiscountPeriodPercentage,DiscountPeriodTotal,serial,comment,attribute,STATUS,attribute2,attribute3,AppliedCategoryDiscount
                      )
                    VALUES
                      (
                        @ProductId,@OrderId,@Quantity,@Price,@Total,@TaxTotal,@TotalBeforeDiscount,@DiscountQuantityPercentage,@DiscountQuantityTotal,@DiscountPeriodPercentage,@DiscountPeriodTotal,@Serial,@Comment,@ProductName,@Status,@TaxPercentage,@ProductPriceText,@AppliedCategoryDiscount
                      );

                    SELECT @@identity FROM   SHOP_ORDER_PRODUCT ", new SqlParameter("ProductId", (this.ProductId != null ? this.ProductId.Value : -1)), new SqlParameter("OrderId", this.OrderId), new SqlParameter("Quantity", this.Quantity),
                new SqlParameter("Price", Price), new SqlParameter("Total", Total), new SqlParameter("TaxTotal", TaxTotal), new SqlParameter("TotalBeforeDiscount", TotalBeforeDiscount),
                new SqlParameter("DiscountQuantityPercentage", DiscountQuantityPercentage), new SqlParameter("DiscountQuantityTotal", DiscountQuantityTotal), new SqlParameter("DiscountPeriodPercentage", DiscountPeriodPercentage),
                new SqlParameter("DiscountPeriodTotal", DiscountPeriodTotal), new SqlParameter("Serial", Helper.ReduceTrim(this.Serial, SerialMax)), new SqlParameter("Comment", Helper.ReduceTrim(this.Comment, CommentMax)),
                new SqlParameter("ProductName", Helper.ReduceTrim(this.ProductName, ProductNameMax)), new SqlParameter("ProductPriceText", Helper.ReduceTrim(this.ProductPriceText, ProductPriceTextMax)), new SqlParameter("Status", 1), 
                new SqlParameter("TaxPercentage", Helper.ReduceTrim(TaxPercentage, TaxPercentageMax)), 
                new SqlParameter("AppliedCategoryDiscount", AppliedCategoryDiscount));

            // Stays null when the scalar cannot be converted, in which case Id is left unchanged
            // and a later Save would insert the row again.
            int? residVal = null;

            try
            {

                // Convert.ToInt32 turns a DBNull scalar into an InvalidCastException, which is
                // logged below instead of propagating; other conversion failures, such as
                // overflow, are not caught.
                residVal = Convert.ToInt32(scalar);
            }
            catch (InvalidCastException ex)
            {
                // Only InvalidCastException is handled; database errors from ExecuteScalar above
                // reach the caller.
                Renmenex.ContentUpdate.DevLog.Write("Renmenex.Shop.SimpleOrderProduct", "SimpleOrderProduct.cs", "web service call", ex.Message);
            }
            if (residVal.HasValue) { this.Id = residVal.Value; }

        }
        //end Insert

        /// <summary>
        /// Saves the list of the simple order products.
        /// </summary>
        /// <param name="products">The products.</param>
        public static void SaveListOfSimpleOrderProducts(List<SimpleOrderProduct> products)
        {
            // A null list is ignored. Each item is saved in its own command, so a failure partway
            // leaves earlier items stored and later ones unsaved.
            if (products != null)
            {
                foreach (SimpleOrderProduct simpleOrderProduct in products)
                {
                    simpleOrderProduct.Save();
                }
            }
        }

        /// <summary>
        /// Saves the list of the simple order products.
        /// </summary>
        /// <param name="products">The products.</param>
        public static void SaveListOfSimpleOrderProducts(List<SimpleOrderProduct> products, int orderId)
        {
            if (products != null)
            {
                foreach (SimpleOrderProduct simpleOrderProduct in products)
                {
                    // Every item is moved to the given order before saving, overriding whatever
                    // OrderId it carried; existing rows are updated to point at that order.
                    simpleOrderProduct.OrderId = orderId;
                    simpleOrderProduct.Save();
                }

            }
        }

        /// <summary>
        /// Gets the list of simple order products.
        /// </summary>
        /// <param name="orderId">The order id.</param>
        /// <returns></returns>
        public static List<SimpleOrderProduct> GetListOfSimpleOrderProducts(int orderId)
        {
            List<SimpleOrderProduct> products = new List<SimpleOrderProduct>();
            // product_id is selected so that items returned here keep their product reference
            // when saved again.
            using (SqlDataReader dr = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text,
                        @"
                                SELECT order_product_id,product_id,order_id,quantity,price,total,taxtotal,TotalBeforeDiscount, DiscountQuantityPercentage,DiscountQuantityTotal,DiscountPeriodPercentage,DiscountPeriodTotal,serial,comment,attribute,attribute2,attribute3,AppliedCategoryDiscount
                                FROM   SHOP_ORDER_PRODUCT
                                WHERE  order_id = @OrderId ",
                        new SqlParameter("OrderId", orderId)))
            {
                while (dr.Read())
                {
                    // The constructor sets OrderId from the argument, not from the order_id
                    // column, which matches because of the WHERE filter. An order with no rows
                    // gives an empty list, not null.
                    products.Add(new SimpleOrderProduct(orderId)
                    {
                        Quantity = DBTools.ToInt32(dr["quantity"]),
                        Price = DBTools.ToDouble(dr["price"]),
                        Total = DBTools.ToDouble(dr["total"]),
                        TaxTotal = DBTools.ToDouble(dr["taxtotal"]),
                        TotalBeforeDiscount = DBTools.ToDouble(dr["TotalBeforeDiscount"]),
                        DiscountQuantityPercentage = DBTools.ToDouble(dr["DiscountQuantityPercentage"]),
                        DiscountQuantityTotal = DBTools.ToDouble(dr["DiscountQuantityTotal"]),
                        DiscountPeriodPercentage = DBTools.ToDouble(dr["DiscountPeriodPercentage"]),
                        DiscountPeriodTotal = DBTools.ToDouble(dr["DiscountPeriodTotal"]),
                        Serial = DBTools.ToString(dr["serial"]),
                        Comment = DBTools.ToString(dr["comment"]),
                        ProductName = DBTools.ToString(dr["attribute"]),
                        Id = DBTools.ToInt32(dr["order_product_id"]),
                        ProductId = dr["product_id"] == DBNull.Value ? (int?)null : DBTools.ToInt32(dr["product_id"]),
                        TaxPercentage = DBTools.ToString(dr["attribute2"]),
                        ProductPriceText = DBTools.ToString(dr["attribute3"]),
                        AppliedCategoryDiscount = DBTools.ToBoolean(dr["AppliedCategoryDiscount"])
                    });
                }
            }

            return products;
        }
        #endregion
    }
}
