/*
 * Represents one shop order stored in SHOP_ORDER, along with its line items in SHOP_ORDER_PRODUCT
 * and its addresses. An instance gets its key from CreateNewOrder, the int constructor, OrderID or
 * GUID. LoadOrder then copies the row into properties. Totals, line items, addresses, customer and
 * payment data are read from the database by the property getters. SaveOrder writes the properties
 * back and assigns the next order number the first time it runs. The static members search and
 * page orders by building SQL from optional filters, and change order status directly or through
 * stored procedures, some of them gated by a shop setting.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using Renmenex.ContentUpdate;
using Renmenex.Contact;
using System.Data;
using Microsoft.ApplicationBlocks.Data;

namespace Renmenex.Shop
{
	/// <summary>
	/// Every instance query filters on mID. It must be set by the int constructor, OrderID, GUID or
	/// CreateNewOrder before totals, products, addresses, SaveOrder or AddProduct are used;
	/// otherwise they run against order id 0.
	/// </summary>
	public class Order
	{
		/// <summary>
		///  For all DateTime formats
		/// </summary>
		public static string OrderDateFormat => "dd.MM.yyyy - H:mm";

		/// <summary>
		/// mTotal and mGrandTotalInclTax only keep the last value read. GrandTotal and
		/// GrandTotalInclTax query the database again on every access.
		/// </summary>
		private double mTotal;
		private string mGUID;
		/// <summary>
		/// These caches are filled on first access by their properties. Setting OrderID or GUID
		/// does not reset them, so they keep data from the order that was loaded when they were
		/// first read.
		/// </summary>
		private OrderProducts mOrderProducts;
		private OrderAddress mShippingAddress;
		private OrderAddress mBillingAddress;
		private List<OrderAddress> mOrderAddresses;
		/// <summary>
		/// Zero means not set. The ContactID setter writes to the database only when both this and
		/// mID are greater than zero.
		/// </summary>
		private int mContactID = 0;
		private int mID = 0;
		private Customer mCustomer;
		private double mGrandTotalInclTax;
		private string mPaymentMethod;
		/// <summary>
		/// Cached DataSet of payment method names for LanguageID, filled once by the PaymentMethods
		/// getter.
		/// </summary>
		private DataSet mPaymentMethods;

		/// <summary>
		/// Enum.GetName turns the chosen value into a string that GetOrdersFiltered compares
		/// against the CASE branches of its ROW_NUMBER ordering. DateDesc has no branch, so it
		/// sorts only by order_id descending.
		/// </summary>
		public enum PossibleSortExpression
		{
			OrderNr,
			OrderDate,
			FirstName,
			LastName,
			PostalCode,
			City,
			ProductsCount,
			TotalCosts,
			Status,
			DateDesc
		}


		/// <summary>
		/// Does not touch the database. mID stays 0 until CreateNewOrder runs or OrderID or GUID is
		/// assigned.
		/// </summary>
		public Order()
		{
			PDFPath = string.Empty;
			PDFGeneratedOrderDocument = string.Empty;
			DifferentAddress = false;
			LanguageID = UtilCommon.GetDefaultLanguage();
		}

		/// <summary>
		/// Sets the key and loads the row right away through LoadOrder. If no row matches, every
		/// property keeps the default set here.
		/// </summary>
		public Order(int orderID)
		{
			PDFPath = string.Empty;
			PDFGeneratedOrderDocument = string.Empty;
			DifferentAddress = false;
			LanguageID = UtilCommon.GetDefaultLanguage();
			mID = orderID;
			LoadOrder(false);
		}


		#region Properties

		/// <summary>
		/// Text formatted by LoadOrder with OrderDateFormat, not a DateTime. Reformatting needs
		/// parsing with that same pattern.
		/// </summary>
		public string OrderDate { get; set; }

		public int PaymentID { get; set; }

		public int LanguageID { get; set; }

		public int OrderNr { get; set; }

		public bool Registered { get; set; }

		public string DeliveryDate { get; set; }

		public string Created { get; set; }

		public int Status { get; set; }

		public int ProductsCount { get; set; }

		public string CCardCompany { get; set; }

		public string CCardNr { get; set; }

		public string CCardExpires { get; set; }

		public string CCardOwner { get; set; }

		public bool DifferentAddress { get; set; }

		public string SpecialField1 { get; set; }

		public string Comment { get; set; }

		public string PDFGeneratedOrderDocument { get; set; }

		public string PDFPath { get; set; }

		public double ShippingCosts { get; set; }

		public double LowQuantitySurcharge { get; set; }


		/// <summary>
		/// Stored value that the caller sets and SaveOrder persists. It is not recomputed from line
		/// items, unlike GrandTotal.
		/// </summary>
		public double TotalCosts { get; set; }
		public double? TotalCostsExclVat { get; set; }
		/// <summary>
		/// The custom pattern groups thousands and keeps two decimals with current-culture
		/// separators. For example, 1234.5 becomes "1,234.50", and 0.5 becomes ".50" because '#'
		/// prints no leading zero.
		/// </summary>
		public string TotalCostsFormatted => TotalCosts.ToString("###,###,###.00");
		public string TotalCostsExclVatFormatted => TotalCostsExclVat.HasValue ? TotalCostsExclVat.Value.ToString("###,###,###.00") : string.Empty;

		/// <summary>
		/// Sums the total of this order's status 3 lines on every read. The GROUP BY ... HAVING
		/// order_id filter returns at most one row. Status 1 lines are summed separately by
		/// GrandTotalShoppingCart.
		/// </summary>
		public double GrandTotal
		{
			get
			{
				mTotal = DBTools.ToDouble(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "SELECT SUM(total) AS total FROM SHOP_ORDER_PRODUCT WHERE status=3 GROUP BY order_id HAVING order_id = @OrderId ",
										new SqlParameter("OrderId", mID)));

				return mTotal;
			}
		}

		public string GrandTotalFormat => GrandTotal.ToString("###,###,###.00");


		public double GrandTotalInclTax
		{
			get
			{
				mGrandTotalInclTax = DBTools.ToDouble(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "SELECT SUM(taxtotal) AS total FROM SHOP_ORDER_PRODUCT WHERE status=3 GROUP BY order_id HAVING order_id = @OrderId ",
													   new SqlParameter("OrderId", mID)));

				return mGrandTotalInclTax;
			}
		}

		public string GrandTotalInclTaxFormat => GrandTotalInclTax.ToString("###,###,###.00");

		/// <summary>
		/// Same query shape as GrandTotal, but over status 1 lines. It is also re-run on every
		/// access.
		/// </summary>
		public double GrandTotalShoppingCart
		{
			get { return DBTools.ToDouble(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "SELECT SUM(total) AS total FROM SHOP_ORDER_PRODUCT WHERE status=1 GROUP BY order_id HAVING order_id = @OrderId ",
													   new SqlParameter("OrderId", mID))); }
		}
		public string GrandTotalShoppingCartFormat => GrandTotalShoppingCart.ToString("###,###,###.00");

		public double GrandTotalInclTaxShoppingCart
		{
			get { return DBTools.ToDouble(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "SELECT SUM(taxtotal) AS total FROM SHOP_ORDER_PRODUCT WHERE status=1 GROUP BY order_id HAVING order_id = @OrderId ",
													   new SqlParameter("OrderId", mID))); }
		}
		public string GrandTotalInclTaxShoppingCartFormat => GrandTotalInclTaxShoppingCart.ToString("###,###,###.00");
        
		public int DiscountId { get; set; }
		public string DiscountName { get; set; }
		public double DiscountPercent { get; set; }
		public string DiscountPercentFormatted => DiscountPercent.ToString("###,###,###.0");
		public double DiscountAmount { get; set; }
		public string DiscountAmountFormatted => DiscountAmount.ToString("###,###,###.00");
		public string DiscountCategoryIds { get; set; }

		/// <summary>
		/// Holds the status 1 and status 3 lines loaded by GetOrderProducts. AddProduct sets the
		/// field back to null so the next access reloads.
		/// </summary>
		public OrderProducts OrderProducts
		{
			get
			{
				if (mOrderProducts == null)
				{
					mOrderProducts = new OrderProducts();

					// GetOrderProducts adds directly into mOrderProducts, so the empty collection
					// must exist before this call.
					GetOrderProducts(mID);
				}

				return mOrderProducts;
			}
		}

		public OrderAddress ShippingAddress
		{
			get
			{
				// Loads the shipping address for mID on first access, unless MapOrderAddress
				// already supplied one.
				if (mShippingAddress == null)
				{
					mShippingAddress = new OrderAddress();
					mShippingAddress.OrderID = mID;
					mShippingAddress.AddressTypeID = (int)OrderAddress.OrderAddress_Type.Shipping;
					mShippingAddress.Load();
				}

				return mShippingAddress;
			}
		}

		public OrderAddress BillingAddress
		{
			get
			{
				// Works like ShippingAddress but with the billing address type. It can also be
				// preset through MapOrderAddress.
				if (mBillingAddress == null)
				{
					mBillingAddress = new OrderAddress();
					mBillingAddress.OrderID = mID;
					mBillingAddress.AddressTypeID = (int)OrderAddress.OrderAddress_Type.Billing;
					mBillingAddress.Load();
				}

				return mBillingAddress;
			}
		}

		public int ContactID
		{
			get
			{
				return mContactID;
			}
			// Assigning a contact also updates SHOP_ORDER immediately when both ids are positive.
			// Before CreateNewOrder, with mID at 0, it only stores the value, and SaveOrder or the
			// insert writes it later.
			set
			{
				mContactID = value;

				if (mContactID > 0 && mID > 0)
				{
					var parameters = new[]
					{
						new SqlParameter("Id", mID),
						new SqlParameter("ContactId", mContactID)
					};

					SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "UPDATE SHOP_ORDER SET contact_id=@ContactId WHERE order_id = @Id ", parameters);
				}
			}
		}

		public int OrderID
		{
			get
			{
				return mID;
			}
			// Assigning an id reloads all scalar properties from that row. The lazily cached
			// products, addresses and customer are left as they were.
			set
			{
				mID = value;
				LoadOrder(false);
			}
		}

		public string GUID
		{
			get
			{
				return mGUID;
			}
			// Looks the order up by its GUID column. LoadOrder then replaces mID with the row's
			// order_id, so OrderID is valid afterwards. If no row matches, mID and the other
			// properties keep their previous values.
			set
			{
				mGUID = value;

				LoadOrder(true);
			}
		}

		public string PaymentMethod
		{
			get
			{
				// Read once for the current PaymentID and LanguageID, then cached. A later
				// PaymentID change is not reflected until the setter stores a new value or null.
				if (mPaymentMethod == null)
				{
					var parameters = new[]
					{
						new SqlParameter("PaymentId", PaymentID),
						new SqlParameter("LanguageId", LanguageID)
					};

					mPaymentMethod = DBTools.ToString(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "SELECT paymentMethod FROM SHOP_PAYMENT WHERE (fk_language_id = @LanguageId) AND (payment_id = @PaymentId) ",
																			   parameters));
				}

				return mPaymentMethod;
			}
			set
			{
				mPaymentMethod = value;
			}
		}

		public Customer Customer
		{
			get
			{
				// The customer is loaded once, and only for a positive contact id. On every access
				// it is linked back to this order through OpenOrder. Without a contact the getter
				// returns null.
				if (mContactID > 0 && mCustomer == null)
				{
					mCustomer = new Customer();
					mCustomer.Load(mContactID.ToString());
				}
				if (mCustomer != null)
					mCustomer.OpenOrder = this;
				return mCustomer;
			}
		}

		public DataSet PaymentMethods
		{
			get
			{
				// Returns all payment method names for LanguageID as a DataSet, queried once and
				// then reused.
				if (mPaymentMethods == null)
				{
					mPaymentMethods = SqlHelper.ExecuteDataset(DBTools.DSN, CommandType.Text, "SELECT paymentMethod FROM SHOP_PAYMENT WHERE language_id = @LanguageId ",
																	new SqlParameter("LanguageId", LanguageID));
				}

				return mPaymentMethods;
			}
		}

		#endregion



		#region Methods

		/// <summary>
		/// Create a new order with OrderState New
		/// </summary>
		public void CreateNewOrder()
		{

			int status;
			// Payment method 3 starts the order in PaymentPending; every other payment method
			// starts it in New.
			status = PaymentID == (int)Payment.PaymentType.PayByCreditCard ? (int)OrderStatus.OrderStatusType.PaymentPending : (int) OrderStatus.OrderStatusType.New;

			CreateNewOrder(status);
		}

		/// <summary>
		/// Inserts a bare SHOP_ORDER row and stores the new identity in mID. The row gets a fresh
		/// GUID, the current ContactID, and created and orderDate set to the server time. The GUID
		/// is written only to the row; mGUID stays unchanged until the order is loaded again.
		/// </summary>
		public void CreateNewOrder(int status)
		{
			var parameters = new[]
			{
				new SqlParameter("Status", status),
				new SqlParameter("ContactId", ContactID),
				new SqlParameter("Guid", System.Guid.NewGuid().ToString())
			};

			Status = status;

			// orderNr is inserted as null. The number is assigned later by SaveOrder, while
			// OrderNr is still 0.
			mID = DBTools.ToInt32(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "INSERT INTO SHOP_ORDER (status, GUID, contact_id, created, orderDate, orderNr) VALUES " +
																			   " (@Status, @Guid, @ContactId, getdate(), getdate(),null); SELECT @@identity FROM SHOP_ORDER ",
																			   parameters));
		}


		/// <summary>
		/// Save Order data to order_id
		/// </summary>
		public void SaveOrder()
		{
			// Builds one UPDATE for row mID from the current property values. It also resets
			// orderDate to the server time on every save and then re-reads the order number.
			var temp = "UPDATE SHOP_ORDER SET ";

			// Save number range !
			if (OrderNr == 0)
			{
				// The next number is the highest existing orderNr plus one. If there is no order
				// number yet, it is the starting-number setting, so the setting minus 1 plus 1
				// gives the setting itself. For example, a maximum of 1042 gives 1043. No orders
				// with a setting of 1000 gives 1000. No orders and no setting gives 0 + 1 = 1.
				temp += @" orderNr = (SELECT COALESCE(MAX(orderNr), (select shop_setting_value from SHOP_SETTINGS where shop_setting_key= 'orderNr_startingNumber') - 1, 0) + 1 AS anz FROM SHOP_ORDER ), ";
			}

			temp += @" contact_id= @ContactID,
							payment_id= @PaymentID, 
							registered= @Registered, 
							deliveryDate= @DeliveryDate, 
							ccardCompany= @CCardCompany, 
							ccardNr= @CCardNr, 
							ccardExpires = @CCardExpires, 
							ccardOwner= @CCardOwner, 
							comment= @Comment, 
							specialField1 = @SpecialField1, 
							PDF_generatedOrderDocument = @PdfGeneratedOrderDocument, 
							PDF_Path = @PdfPath, 
							ShippingCosts = @ShippingCosts, 
							LowQuantitySurcharge = @LowQuantitySurcharge, 
							ProductsCount = @ProductsCount, 
							TotalCosts = @TotalCosts, 
							differentAddress= @DifferentAddress, 
                            TotalCostsExclVat = @TotalCostsExclVat,
                            DiscountId = @DiscountId,
                            DiscountName = @DiscountName,
                            DiscountPercent = @DiscountPercent,
                            DiscountAmount = @DiscountAmount,
                            DiscountCategoryIds = @DiscountCategoryIds,
							status=  @Status, 
							orderDate = getdate() 
				WHERE order_id = @OrderId ";


			var parameters = new List<SqlParameter>
			{
				new SqlParameter("ContactId", mContactID),
				new SqlParameter("PaymentId", PaymentID),
				new SqlParameter("Registered", System.Convert.ToInt32(Registered)),
				new SqlParameter("DifferentAddress", System.Convert.ToInt32(DifferentAddress)),
				new SqlParameter("ShippingCosts", ShippingCosts),
				new SqlParameter("LowQuantitySurcharge", LowQuantitySurcharge),
				new SqlParameter("ProductsCount", ProductsCount),
				new SqlParameter("TotalCosts", TotalCosts),
				new SqlParameter("TotalCostsExclVat", TotalCostsExclVat ?? (object) DBNull.Value),
				new SqlParameter("Status", Status),
				new SqlParameter("OrderId", mID),
				new SqlParameter("DiscountId", DiscountId),
				new SqlParameter("DiscountName", DiscountName),
				new SqlParameter("DiscountPercent", DiscountPercent),
				new SqlParameter("DiscountAmount", DiscountAmount),
				new SqlParameter("DiscountCategoryIds", DiscountCategoryIds)
			};

			// Empty or null strings are written as DBNull, so cleared text fields become NULL in
			// the row rather than empty strings.
			parameters.Add(string.IsNullOrEmpty(DeliveryDate) ? new SqlParameter("DeliveryDate", DBNull.Value) : new SqlParameter("DeliveryDate", DeliveryDate));
			parameters.Add(string.IsNullOrEmpty(CCardNr) ? new SqlParameter("CCardNr", DBNull.Value) : new SqlParameter("CCardNr", CCardNr));
			parameters.Add(string.IsNullOrEmpty(CCardCompany) ? new SqlParameter("CCardCompany", DBNull.Value) : new SqlParameter("CCardCompany", CCardCompany));
			parameters.Add(string.IsNullOrEmpty(CCardExpires) ? new SqlParameter("CCardExpires", DBNull.Value) : new SqlParameter("CCardExpires", CCardExpires));
			parameters.Add(string.IsNullOrEmpty(CCardOwner) ? new SqlParameter("CCardOwner", DBNull.Value) : new SqlParameter("CCardOwner", CCardOwner));
			parameters.Add(string.IsNullOrEmpty(Comment) ? new SqlParameter("Comment", DBNull.Value) : new SqlParameter("Comment", Comment));
			parameters.Add(string.IsNullOrEmpty(SpecialField1) ? new SqlParameter("SpecialField1", DBNull.Value) : new SqlParameter("SpecialField1", SpecialField1));
			parameters.Add(string.IsNullOrEmpty(PDFGeneratedOrderDocument)
				? new SqlParameter("PdfGeneratedOrderDocument", DBNull.Value)
				: new SqlParameter("PdfGeneratedOrderDocument", PDFGeneratedOrderDocument));
			parameters.Add(string.IsNullOrEmpty(PDFPath) ? new SqlParameter("PdfPath", DBNull.Value) : new SqlParameter("PdfPath", PDFPath));

			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, temp, parameters.ToArray());


			// Reading the number back gives OrderNr its value from the database. The next
			// SaveOrder call then skips the numbering clause.
			OrderNr = DBTools.ToInt32(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "SELECT orderNr FROM SHOP_ORDER WHERE order_id= @OrderId ",
															   new SqlParameter("OrderId", mID)));
		}



		/// <summary>
		/// Exchange Order Status
		/// </summary>
		/// <param name="statusBefore"></param>
		/// <param name="statusAfter"></param>
		/// <param name="userId"></param>
		public static void ExchangeOrderStatus(int statusBefore, int statusAfter, int userId)
		{
			// The SHOP_AllowEditOrderStatus setting gates this method. When the setting is off, it
			// throws before touching the database.
			if (!IsAllowUpdateOrderStatus())
			{
				throw new Exception("Not allowed to change order status");
			}

			// The stored procedure receives the old status, the new status and the acting user id.
			var parameters = new SqlParameter[] {
				new SqlParameter("@statusBefore", statusBefore),
				new SqlParameter("@statusAfter", statusAfter),
				new SqlParameter("UserID", userId) };


			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure,
				"udsp_CU_ExchangeOrderStatus", parameters);
		}

		/// <summary>
		/// Change Order Status
		/// </summary>
		/// <param name="id"></param>
		/// <param name="status"></param>
		public static void ChangeOrderStatus(int id, int status)
		{
			var parameters = new[]
			{
				new SqlParameter("Id", id),
				new SqlParameter("status", status)
			};

			var updateQuery = @"UPDATE SHOP_ORDER SET [status]=@status WHERE order_id = @Id";

			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, updateQuery, parameters);
		}

		/// <summary>
		/// Change Order Status
		/// </summary>
		/// <param name="id"></param>
		/// <param name="status"></param>
		/// <param name="userId"></param>
		public static void ChangeOrderStatus(int id, int status, int userId)
		{
			// Same settings gate as ExchangeOrderStatus. The update goes through the stored
			// procedure, which also receives the user id.
			if (!IsAllowUpdateOrderStatus())
			{
				throw new Exception("Not allowed to change order status");
			}

			var parameters = new SqlParameter[] {
				new SqlParameter("Id",id), 
				new SqlParameter("status",status),
				new SqlParameter("UserID", userId) };


			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.StoredProcedure,
				"udsp_CU_ChangeOrderStatus", parameters);
		}

		public static bool CheckExistingOrderWithStatus(int statusId)
		{
			// The T-SQL returns 1 or 0, which Convert.ToBoolean maps to true or false.
			return Convert.ToBoolean(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text,
				"if (exists (select * from SHOP_ORDER where status=@status)) select 1 else select 0",
				new[] { new SqlParameter("@status", statusId) }));
		}

		public static bool IsAllowUpdateOrderStatus()
		{
			return UtilCommon.IsSettingTrue("SHOP_AllowEditOrderStatus");
		}


		/// <summary>
		/// Add Product to order_id
		/// </summary>
		/// <param name="productID"></param>
		/// <param name="quantity"></param>
		/// <param name="attribute"></param>
		/// <param name="status"></param>
		public void AddProduct(int productID, int quantity, string attribute, int status)
		{
			// A multiplier of 1 keeps the catalogue price unchanged.
			AddProduct(productID, quantity, attribute, status, 1);
		}


		/// <summary>
		/// Add Product to order_id
		/// </summary>
		/// <param name="productID"></param>
		/// <param name="quantity"></param>
		/// <param name="attribute"></param>
		/// <param name="status"></param>
		public void AddProduct(int productID, int quantity, string attribute, int status, double priceMultiplier)
		{
			// The stored procedure creates the line and returns its id through an output
			// parameter. The line is then loaded, given its status and quantity, priced from the
			// catalogue product and saved through UpdateProduct.
			using (var conn = new SqlConnection(DBTools.DSN))
			{
				try
				{
					var product = new OrderProduct();

					var parameters = new SqlParameter[5];
					parameters[0] = new SqlParameter("@productID", SqlDbType.Int) { Value = productID };
					parameters[1] = new SqlParameter("@orderID", SqlDbType.Int) { Value = mID };
					parameters[2] = new SqlParameter("@attribute", SqlDbType.VarChar, 255) { Value = attribute };
					parameters[3] = new SqlParameter("@status", SqlDbType.Int) { Value = status };
					parameters[4] = new SqlParameter("@orderproductid", SqlDbType.Int)
					{
						Direction = ParameterDirection.Output
					};


					conn.Open();

					var cmd = new SqlCommand("SHOP_SaveOrderProduct", conn) { CommandType = CommandType.StoredProcedure };

					cmd.Parameters.AddRange(parameters);

					cmd.ExecuteNonQuery();



					// The output value is only available after ExecuteNonQuery has run.
					var orderProductId = DBTools.ToInt32(cmd.Parameters["@orderproductid"].Value.ToString());

					product.ID = orderProductId;
					product.ProductID = productID;
					product.Load();
					product.Status = status;
					// The quantity is set before the price is calculated, but the totals below are
					// computed from the quantity argument directly.
					product.SetQuantity(quantity);

					// get Product Price
					var prod1 = new Product();
					prod1.ID = productID;
					prod1.Load();
					// Example: a catalogue price of 20, quantity 3, multiplier 0.5 and tax rate 19
					// give Price 10, Total 30 and TotalInclTax 30 × 1.19 = 35.7.
					product.Price = prod1.Price * priceMultiplier;
					product.Total = prod1.Price * quantity * priceMultiplier;
					product.TotalInclTax = product.Total * (1 + prod1.TaxRate / 100);

					product.UpdateProduct();

					// Lines with status 1 or 3 are read back from the database on the next access.
					if (status == 1 || status == 3)
						mOrderProducts = null;
					else
						OrderProducts.Add(product);
				}
				catch (Exception ex)
				{
					// Any failure is only logged and the method returns normally. Callers cannot
					// tell from this method whether the line was added.
					DevLog.Write("Order.AddProduct()", "Order.cs", "add product failed", ex.Message);
				}
			}

		}

		/// <summary>
		/// Physically deletes a single line by its order_product_id, unlike Delete and
		/// RemoveAllProducts, which mark rows with status 99.
		/// </summary>
		public void RemoveProduct(string orderProductId)
		{
			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "Delete SHOP_ORDER_PRODUCT WHERE order_product_id = @ProductId ",
										new SqlParameter("ProductId", orderProductId));
		}

		public void Delete()
		{
			// Lines are marked first, then the order itself. Both use status 99, which the totals
			// and GetOrderProducts skip because they only read status 1 or 3.
			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "UPDATE SHOP_ORDER_PRODUCT SET status=99 WHERE order_id = @OrderId ",
										new SqlParameter("OrderId", mID));


			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "UPDATE SHOP_ORDER SET status=99 WHERE order_id = @OrderId ",
										new SqlParameter("OrderId", mID));
		}
		/// <summary>
		/// Marks every line of this order with status 99 and leaves the order row's status
		/// unchanged.
		/// </summary>
		public void RemoveAllProducts()
		{
			SqlHelper.ExecuteNonQuery(DBTools.DSN, CommandType.Text, "UPDATE SHOP_ORDER_PRODUCT SET status=99 WHERE order_id = @OrderId ",
										new SqlParameter("OrderId", mID));
		}

		/// <summary>
		/// Reads one SHOP_ORDER row by GUID or by id and copies every column into properties. It
		/// sets the backing fields of ContactID and OrderID directly, so loading never triggers
		/// their setters' database writes or a second load.
		/// </summary>
		private void LoadOrder(bool useGuid)
		{

			var parameters = new List<SqlParameter>();

			// The ProductsCount subquery sums quantity over all of the order's lines, whatever
			// their status.
			var sqlTemp = @"
SELECT *, (SELECT SUM(quantity) AS ProductCount FROM SHOP_ORDER_PRODUCT
				WHERE  SHOP_ORDER_PRODUCT.order_id =SHOP_ORDER.order_id) As ProductsCount 
FROM SHOP_ORDER ";



			if (useGuid)
			{
				sqlTemp += " WHERE guid= @Guid ";
				parameters.Add(new SqlParameter("Guid", mGUID));
			}
			else
			{
				sqlTemp += " WHERE order_id = @OrderId ";
				parameters.Add(new SqlParameter("OrderId", mID));
			}

			using (var reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sqlTemp, parameters.ToArray()))
			{
				// With no matching row, nothing is assigned and the object keeps its current
				// values.
				if (reader.Read())
				{
					mID = DBTools.ToInt32(reader["order_id"]);
					OrderNr = DBTools.ToInt32(reader["orderNr"]);
					mContactID = DBTools.ToInt32(reader["contact_id"]);
					OrderDate = DBTools.ToDateTimeString(reader["orderDate"], OrderDateFormat);
					Status = DBTools.ToInt32(reader["status"]);
					PaymentID = DBTools.ToInt32(reader["payment_id"]);
					Registered = DBTools.ToBoolean(reader["registered"]);
					Created = DBTools.ToString(reader["created"]);
					mGUID = DBTools.ToString(reader["guid"]);
					DeliveryDate = DBTools.ToString(reader["deliveryDate"]);
					DifferentAddress = DBTools.ToBoolean(reader["differentAddress"]);
					CCardCompany = DBTools.ToString(reader["ccardCompany"]);
					CCardNr = DBTools.ToString(reader["ccardNr"]);
					CCardExpires = DBTools.ToString(reader["ccardExpires"]);
					CCardOwner = DBTools.ToString(reader["ccardOwner"]);
					SpecialField1 = DBTools.ToString(reader["specialField1"]);
					Comment = DBTools.ToString(reader["comment"]);
					ProductsCount = DBTools.ToInt32(reader["ProductsCount"]);
					TotalCosts = DBTools.ToDouble(reader["TotalCosts"]);
					TotalCostsExclVat = DBTools.ToDouble(reader["TotalCostsExclVat"]);

					ShippingCosts = DBTools.ToDouble(reader["ShippingCosts"]);
					LowQuantitySurcharge = DBTools.ToDouble(reader["LowQuantitySurcharge"]);
                    DiscountId = DBTools.ToInt32(reader["DiscountId"]);
				    DiscountName = DBTools.ToString(reader["DiscountName"]);
				    DiscountPercent = DBTools.ToDouble(reader["DiscountPercent"]);
				    DiscountAmount = DBTools.ToDouble(reader["DiscountAmount"]);
				    DiscountCategoryIds = DBTools.ToString(reader["DiscountCategoryIds"]);
                    
					PDFGeneratedOrderDocument = DBTools.ToString(reader["PDF_generatedOrderDocument"]);
					PDFPath = DBTools.ToString(reader["PDF_path"]);
				}
			}
		}

		/// <summary>
		/// Builds one OrderProduct for each status 1 or status 3 line of the given order, joined
		/// with SHOP_PRODUCT to get the product number, and adds it to mOrderProducts.
		/// </summary>
		private void GetOrderProducts(int orderId)
		{
			using (var reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text,
				"SELECT order_product_id, shop_order_product.product_id, order_id, quantity, shop_order_product.price, total, taxtotal, serial, licence, comment, attribute, SHOP_PRODUCT.productnr, SHOP_ORDER_PRODUCT.status FROM SHOP_ORDER_PRODUCT inner join SHOP_PRODUCT on SHOP_ORDER_PRODUCT.product_id=SHOP_PRODUCT.product_id WHERE (shop_order_product.status = 3 OR shop_order_product.status = 1) AND order_id = @OrderId",
				new SqlParameter("OrderId", orderId)))
			{
				while (reader.Read())
				{
					var orderProduct = new OrderProduct
					{
						ID = DBTools.ToInt32(reader["order_product_id"]),
						LanguageID = LanguageID,
						ProductID = DBTools.ToInt32(reader["product_id"]),
						OrderID = DBTools.ToInt32(reader["order_id"])
					};

					// Load runs first. The values below then overwrite its result with what is
					// stored on the order line itself.
					orderProduct.Load();
					orderProduct.Quantity = DBTools.ToInt32(reader["quantity"]);
					orderProduct.Price = DBTools.ToDouble(reader["price"]);
					orderProduct.Total = DBTools.ToDouble(reader["total"]);
					orderProduct.TotalInclTax = DBTools.ToDouble(reader["taxtotal"]);
					orderProduct.Serial = DBTools.ToString(reader["serial"]);
					orderProduct.Licence = DBTools.ToString(reader["licence"]);
					orderProduct.Comment = DBTools.ToString(reader["comment"]);
					orderProduct.Attribute = DBTools.ToString(reader["attribute"]);
					orderProduct.ProductNr = DBTools.ToString(reader["productNr"]);
					orderProduct.Status = DBTools.ToInt32(reader["status"]);

					mOrderProducts.Add(orderProduct);
				}
			}
		}



		/// <summary>
		/// Returns true when at least one line of the order has the given product and status. TOP 1
		/// stops the query after the first match.
		/// </summary>
		public bool checkSearchOrderProduct(int orderId, int productId, int status)
		{
			var parameters = new[]
			{
				new SqlParameter("OrderId", orderId),
				new SqlParameter("ProductId", productId.ToString()),
				new SqlParameter("Status", status.ToString())
			};


			var erg = false;


			using (var reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, " SELECT TOP 1 * FROM SHOP_ORDER_PRODUCT WHERE (status = @Status) AND (order_id = @OrderId) AND (product_id = @ProductId )",

														 parameters))
			{
				erg = reader.HasRows;
			}

			return erg;
		}

		#endregion




		#region Static Methods


		public static int GetMaxOrderNumber()
		{
			return DBTools.ToInt32(SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, "SELECT MAX(orderNr) AS anz FROM SHOP_ORDER"));
		}

		/// <summary>
		/// A null contact returns an empty list without a query. Ids are read first and the reader
		/// is closed before building the Order objects, each of which runs its own query in its
		/// constructor.
		/// </summary>
		public static List<Order> GetOrdersByUser(int? contactId)
		{
			var orders = new List<Order>();

			if (!contactId.HasValue)
				return orders;
			
			var orderIds = new List<int>();

			var parameter = new SqlParameter("ContactId", contactId);

			var reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text,
				"SELECT order_id FROM SHOP_ORDER WHERE contact_id = @ContactId ORDER BY order_id DESC", parameter);

			while (reader.Read())
			{
				orderIds.Add(Convert.ToInt32(reader[0]));
			}

			reader.Close();

			foreach (var orderId in orderIds)
			{
				orders.Add(new Order(orderId));
			}

			return orders;
		}
		
		/// <summary>
		/// Page numbers start at 0. For example, page 2 with 10 orders per page gives offset 20, so
		/// rows 21 to 30 are fetched.
		/// </summary>
		public static PagedOrderListResultDTO GetPagedOrdersFilteredAndSorted(int page, bool orderAscending = false,
			PossibleSortExpression sortExpression = PossibleSortExpression.OrderDate, DateTime? startDate = null,
			DateTime? endDate = null, int? orderNr = null, string firstname = null, string lastname = null, string postalcode = null, string city = null,
			int? minAmoutOfProducts = null, int? maxAmoutOfProducts = null, double? minTotalCosts = null, double? maxTotalCosts = null,
			int? state = null,  int? contactId = null)
		{
			var returnObject = new PagedOrderListResultDTO();
			var numberOfOrdersPerPage = Configuration.NumberOfOrdersToDisplayOnContactShopOrders;

			returnObject.Orders = GetOrdersFiltered(
				page * numberOfOrdersPerPage,
				numberOfOrdersPerPage,
				orderAscending,
				sortExpression,
				startDate,
				endDate,
				orderNr, firstname, lastname, postalcode, city,
				minAmoutOfProducts, maxAmoutOfProducts, minTotalCosts, maxTotalCosts,
				state, contactId);

			// Fewer results than a full page marks the end. When the total is an exact multiple of
			// the page size, the last full page still reports false and the following page comes
			// back empty.
			returnObject.IsLastPossibleResultList = returnObject.Orders.Count < numberOfOrdersPerPage;
			return returnObject;
		}

		/// <summary>
		/// When ordersToGet is null, the query selects matching order ids without ORDER BY or
		/// paging. When it is set, the filters are placed inside a CTE numbered by the chosen sort,
		/// and only the requested row range is returned.
		/// </summary>
		public static List<Order> GetOrdersFiltered(int offset = 0, int? ordersToGet = null, bool orderAscending = false, PossibleSortExpression sortExpression = PossibleSortExpression.OrderDate, DateTime? startDate = null, DateTime? endDate = null,
			int? orderNr = null, string firstname = null, string lastname = null, string postalcode = null, string city = null, int? minAmoutOfProducts = null, int? maxAmoutOfProducts = null,
			double? minTotalCosts=null,double? maxTotalCosts = null,
    		int? state = null, int? contactId = null)
		{
			var orders = new List<Order>();
			var orderIds = new List<int>();
			var parameters = new List<SqlParameter>();
			var sql = @"   SELECT o.order_id 
									From dbo.[SHOP_ORDER] o
									LEFT OUTER JOIN dbo.[SHOP_ORDERADDRESS] oAddress on o.[order_id] = oAddress.[order_id] AND oAddress.addresstype_id = 0 
";

			if (ordersToGet.HasValue)
			{
				parameters.Add(new SqlParameter("Offset", offset));
				parameters.Add(new SqlParameter("OrdersToGet", ordersToGet));

				// This replaces the unpaged query start with a CTE whose body carries the joins,
				// the row number and the WHERE clause.
				sql = @"
With OrderEntities As 
(
    Select ";

				// Only the CASE matching both parameters yields values, and every other CASE is
				// null for all rows. order_id descending breaks ties and is the only ordering when
				// no branch matches.
				sql += @" ROW_NUMBER() Over (Order By 
				case when @SortExpression = 'OrderDate' and @SortDirection = 'ASC' 
				    then o.orderDate end asc, 
				case when @SortExpression = 'OrderDate' and @SortDirection = 'DESC' 
				    then o.orderDate end desc,
				case when @SortExpression = 'OrderNr' and @SortDirection = 'ASC' 
				    then o.orderNr end asc, 
				case when @SortExpression = 'OrderNr' and @SortDirection = 'DESC' 
				    then o.OrderNr end desc,
				case when @SortExpression = 'FirstName' and @SortDirection = 'ASC' 
				    then oAddress.firstname end asc, 
				case when @SortExpression = 'FirstName' and @SortDirection = 'DESC' 
				    then oAddress.firstname end desc,
				case when @SortExpression = 'LastName' and @SortDirection = 'ASC' 
				    then oAddress.lastname end asc, 
				case when @SortExpression = 'LastName' and @SortDirection = 'DESC' 
				    then oAddress.lastname end desc,
				case when @SortExpression = 'PostalCode' and @SortDirection = 'ASC' 
				    then oAddress.postalcode end asc, 
				case when @SortExpression = 'PostalCode' and @SortDirection = 'DESC' 
				    then oAddress.postalcode end desc,
				case when @SortExpression = 'City' and @SortDirection = 'ASC' 
				    then oAddress.city end asc, 
				case when @SortExpression = 'City' and @SortDirection = 'DESC' 
				    then oAddress.city end desc,
				case when @SortExpression = 'ProductsCount' and @SortDirection = 'ASC' 
				    then o.ProductsCount end asc, 
				case when @SortExpression = 'ProductsCount' and @SortDirection = 'DESC' 
				    then o.ProductsCount end desc,
				case when @SortExpression = 'TotalCosts' and @SortDirection = 'ASC' 
				    then o.TotalCosts end asc, 
				case when @SortExpression = 'TotalCosts' and @SortDirection = 'DESC' 
				    then o.TotalCosts end desc,
                case when @SortExpression = 'Status' and @SortDirection = 'ASC' 
				    then o.Status end asc, 
                case when @SortExpression = 'Status' and @SortDirection = 'DESC' 
				    then o.Status end desc,
				o.order_id desc
				) As RowNbr ";

				parameters.Add(new SqlParameter("SortDirection", orderAscending ? "ASC" : "DESC"));
				parameters.Add(new SqlParameter("SortExpression", Enum.GetName(typeof(PossibleSortExpression), sortExpression)));

				sql += @" , o.[order_id]
    From dbo.[SHOP_ORDER] o
	LEFT OUTER JOIN dbo.[SHOP_ORDERADDRESS] oAddress on o.[order_id] = oAddress.[order_id] AND oAddress.addresstype_id = 0
";
			}

			var whereAddedAlready = false;

			if (startDate.HasValue)
			{
				// Each filter is appended only when its argument is given, and all given filters
				// are combined with AND.
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[created] >= @StartDate ");
				parameters.Add(new SqlParameter("StartDate", startDate.Value.Date));
			}

			if (endDate.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[created] < @EndDate ");
			    // The end date is exclusive but advanced by a day. For example, an end date at
			    // 14:30 on day 5 becomes "< midnight starting day 6", so all of day 5 is included.
			    parameters.Add(new SqlParameter("EndDate", endDate.Value.AddDays(1).Date));
			}

			if (orderNr.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[orderNr] = @OrderNr ");
				parameters.Add(new SqlParameter("OrderNr", orderNr));
			}

			if (!string.IsNullOrEmpty(firstname))
			{
				// First name, last name and city match anywhere in the value. The postal code
				// below must match exactly.
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [oAddress].[firstname] LIKE '%' + @FirstName + '%' ");
				parameters.Add(new SqlParameter("FirstName", firstname));
			}

			if (!string.IsNullOrEmpty(lastname))
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [oAddress].[lastname] LIKE '%' + @LastName + '%' ");
				parameters.Add(new SqlParameter("LastName", lastname));
			}

			if (!string.IsNullOrEmpty(postalcode))
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [oAddress].[postalcode] = @Postalcode ");
				parameters.Add(new SqlParameter("Postalcode", postalcode));
			}

			if (!string.IsNullOrEmpty(city))
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [oAddress].[city] LIKE '%' + @City + '%' ");
				parameters.Add(new SqlParameter("City", city));
			}

			if (minAmoutOfProducts.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[ProductsCount] >= @MinAmoutOfProducts ");
				parameters.Add(new SqlParameter("MinAmoutOfProducts", minAmoutOfProducts.Value));
			}

			if (maxAmoutOfProducts.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[ProductsCount] <= @MaxAmoutOfProducts ");
				parameters.Add(new SqlParameter("MaxAmoutOfProducts", maxAmoutOfProducts.Value));
			}
            if (minTotalCosts.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[TotalCosts] >= @minTotalCosts ");
				parameters.Add(new SqlParameter("minTotalCosts", minTotalCosts.Value));
			}

			if (maxTotalCosts.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[TotalCosts] <= @maxTotalCosts ");
				parameters.Add(new SqlParameter("maxTotalCosts", maxTotalCosts.Value));
			}

			if (state.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[status] = @Status ");
				parameters.Add(new SqlParameter("Status", state.Value));
			}

			if (contactId.HasValue)
			{
				AddWhereOrAndToSql(ref whereAddedAlready, ref sql, " [o].[contact_id] = @ContactId ");
				parameters.Add(new SqlParameter("ContactId", contactId.Value));
			}

			if (ordersToGet.HasValue)
			{
				// This closes the CTE. Example: offset 20 and 10 orders to get keep rows 21 to 30.
				sql += @" )
Select [oe].[order_id]
From OrderEntities oe
Where oe.RowNbr Between (@Offset + 1) AND (@Offset + @OrdersToGet) ";
			}

			using (var reader = SqlHelper.ExecuteReader(DBTools.DSN, CommandType.Text, sql, parameters.ToArray()))
			{
				while (reader.Read())
				{
					orderIds.Add(Convert.ToInt32(reader[0]));
				}
			}

			// Each id becomes a fully loaded Order, which costs one additional query per order.
			foreach (var orderId in orderIds)
			{
				orders.Add(new Order(orderId));
			}

			return orders;
		}

		/// <summary>
		/// The first condition added starts the WHERE clause. Later ones are joined with AND, and
		/// the ref flag tracks which case applies.
		/// </summary>
		public static void AddWhereOrAndToSql(ref bool whereAddedAlready, ref string sql, string condition)
		{
			if (whereAddedAlready)
			{
				sql += " AND " + condition + " ";
			}
			else
			{
				sql += " WHERE " + condition + " ";
				whereAddedAlready = true;
			}
		}


    #endregion

    /// <summary>
    /// Puts an address that is already loaded into the billing or shipping cache, so those getters
    /// skip their database load. Null and other address types are ignored.
    /// </summary>
    public void MapOrderAddress(OrderAddress orderAddress)
    {
      if (orderAddress != null)
      {
        switch (orderAddress.AddressTypeID)
        {
          case (int)OrderAddress.OrderAddress_Type.Billing:
            mBillingAddress = orderAddress;
            break;
          case (int)OrderAddress.OrderAddress_Type.Shipping:
            mShippingAddress = orderAddress;
            break;
        }
      }
    }

    /// <summary>
    /// returns number of shop-order-products, which correspond to given order-id
    /// </summary>
    /// <param name="orderId"></param>
    /// <returns></returns>
    public static int CountShopOrderProductsPerOrder(int orderId)
    {
        // Counts quantity, not rows, across all of the order's lines whatever their status. For
        // example, lines with quantities 2 and 3 give 5.
        var result = SqlHelper.ExecuteScalar(DBTools.DSN, CommandType.Text, @"
				SELECT SUM(quantity) AS ProductCount FROM SHOP_ORDER_PRODUCT
				WHERE  order_id = @OrderId ",
            new SqlParameter("OrderId", orderId));

        // An order without lines makes SUM return NULL, which is mapped to 0 here.
        return result != null && result != DBNull.Value ? (int) result : 0;
    }

    /// <summary>
    /// returns number of shop-order-products
    /// </summary>
    /// <returns></returns>
    public int CountShopOrderProducts()
    {
      return CountShopOrderProductsPerOrder(mID);
    }

     /// <summary>
     /// An empty or null path leaves the stored PDF path unchanged.
     /// </summary>
     public static void SetPdfPath(int orderId, string path)
        {
            if (!string.IsNullOrEmpty(path))
            {
                var parameters = new[]
                                    {
                                        new SqlParameter("Path", path),
                                        new SqlParameter("OrderId", orderId)
                                    };


                SqlHelper.ExecuteNonQuery(DBTools.DSN,
                                           CommandType.Text, @"UPDATE SHOP_ORDER SET 
					PDF_path = @Path
					WHERE order_id = @OrderId ",
                                           parameters);
            }
        }

     public List<OrderAddress> OrderAddresses
     {
         get
         {
             // All addresses of the order are loaded once and then cached. This list is separate
             // from the ShippingAddress and BillingAddress caches.
             return mOrderAddresses ?? (mOrderAddresses = OrderAddress.GetAllAddresses(mID));
         }
     }

		}
}
