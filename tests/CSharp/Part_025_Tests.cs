/*
 * Exercises the shop library the way the admin pages, the public order handlers and the contact
 * editor call it, against a live database holding the seed's shop data. Each test builds its own
 * rows, such as orders, categories, tax codes, contacts and exchange rates, through the library or
 * through raw SQL via the shared Scalar helper. It then reads them back through fresh objects or
 * direct queries, so the assertions see stored state rather than in-memory state. Unique names and
 * random ids keep runs from colliding with earlier rows.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Linq;
using Renmenex.Shop;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>025 Renmenex.Shop as its callers use it (045 shop admin, 024 public order handlers, 001 contact orders),
    /// on the database at CU_DSN with the seed's shop: categories 2 Books and 3 Courses, products 1-3, tax codes 1 (8.1 %)
    /// and 2 (2.6 %), payments 1-3, order numbers from 1000.</summary>
    public class Part_025_Tests
    {
        static Part_025_Tests()
        {
            // 005's Utility keeps the DSN of the first read: read it from the test config
            Assert.NotEqual("", Renmenex.ContentUpdate.Utility.ConnString);
        }

        /// <summary>
        /// Builds an order with one product line for a contact, at order status 5, and returns the
        /// instance that was saved, so callers can read OrderNr, OrderID and OrderProducts from it.
        /// </summary>
        static Order NewOrderOfContact(int contactId, int productId, int quantity, int lineStatus)
        {
            // 001 OrderProducts.SearchResultGrid_RowCommand: CreateNewOrder, then a fresh Order by id, AddProduct, ContactID, SaveOrder
            var created = new Order();
            // CreateNewOrder gives the order its id and number; only that id is carried over to a
            // second instance, which receives the line and the contact before SaveOrder writes
            // them.
            created.CreateNewOrder();
            var order = new Order();
            order.OrderID = created.OrderID;
            order.Status = 5;
            order.AddProduct(productId, quantity, "", lineStatus);
            order.ContactID = contactId;
            order.SaveOrder();
            return order;
        }

        [Fact]
        public void CategorySavedUnderAParentIsListedThereAndDeletingHidesIt()
        {
            // 045 CategoriesAdmin.SaveButton_Click and CategoryOverview (ID 0: the top level)
            Assert.Contains("Bücher", new Category { ID = 0, LanguageID = 0 }.Categories.Cast<Category>().Select(c => c.Name));
            var parent = new Category { ID = 2, LanguageID = 0 };
            parent.Load();
            var name = Unique("Kategorie ");
            var cat = new Category { ID = 0, Name = name, LanguageID = 0, ParentCategory = parent, Status = 1, Text = "Text" };
            cat.Save();
            // Seed categories end at 3, so an id above 3 shows Save inserted a new row and wrote
            // the id back onto the object.
            Assert.True(cat.ID > 3);

            var loaded = new Category { ID = cat.ID, LanguageID = 0 };
            loaded.Load();
            Assert.Equal(name, loaded.Name);
            // The parent, category 2, sits at the top level, so a child saved under it reads back
            // at level 2.
            Assert.Equal(2, loaded.Level);
            Assert.Equal(2, loaded.ParentCategory.ID);
            Assert.Equal("Text", loaded.Text);
            Assert.Contains(name, new Category { ID = 2, LanguageID = 0 }.Categories.Cast<Category>().Select(c => c.Name));

            cat.Delete();
            // A freshly loaded parent is queried after Delete, so the check reflects the database
            // and not a cached list.
            Assert.DoesNotContain(name, new Category { ID = 2, LanguageID = 0 }.Categories.Cast<Category>().Select(c => c.Name));
        }

        [Fact]
        public void ProductSavedByTheArticleAdminLoadsWithTextTaxRateCategoryAndIsFound()
        {
            // 045 ArticleAdmin.SaveProduct, AddCategory and the search by product number
            var nr = Unique("T-");
            var p = new Product { LanguageID = 0, Nr = nr, Price = 12.5, TaxCode = 1, Status = 3, QuantityUnit = 1, Manufacturer = 1 };
            p.ProductDescriptions.Add(new ProductDescription { LanguageID = 0, Description1 = "Testartikel", Text1 = "Langtext" });
            p.Save();
            // Products 1 to 3 are seeded, so a larger id means a new row.
            Assert.True(p.ID > 3);
            p.AddCategory(3);

            var loaded = new Product { ID = p.ID, LanguageID = 0 };
            loaded.Load();
            Assert.Equal(nr, loaded.Nr);
            Assert.Equal(12.5, loaded.Price, 2);
            // The product was saved with tax code 1, and Load resolves it to that code's rate,
            // 8.1.
            Assert.Equal(8.1, loaded.TaxRate, 2);
            Assert.Equal("Testartikel", loaded.Description1);
            Assert.Equal("Muster AG", loaded.ManufacturerName);
            Assert.Equal(new[] { 3 }, loaded.Categories.Cast<Category>().Select(c => c.ID).ToArray());

            var found = new Products();
            // The product number is unique per run, so a search on it must yield exactly one
            // product.
            found.Search(nr, false, "", new string[0], "", 0);
            Assert.Equal(1, found.Count);

            loaded.RemoveCategories();
            // A new Product is read here, not the loaded one, so the count comes from the stored
            // category links after RemoveCategories.
            Assert.Equal(0, new Product { ID = p.ID, LanguageID = 0 }.Categories.Count);

            // the article admin's manufacturer list, read by index
            var makers = new Manufacturers();
            makers.Load();
            // The list is read through its indexer as the admin does; IsType checks each element
            // really is a Manufacturer before its name is taken.
            Assert.Contains("Muster AG", Enumerable.Range(0, makers.Count).Select(i => Assert.IsType<Manufacturer>(makers[i]).Manufacturername));
        }

        [Fact]
        public void TaxCodesListOnlyActiveRatesUnlessAllAreAsked()
        {
            // 045 TaxcodeAdmin: a new code (ID -1) is inserted; FillGrid lists with ShowAll
            var off = new TaxCode { Status = 0, TaxRate = 3.3m };
            // A rate of 3.3 saved with status 0 is inactive, so only the ShowAll listing may
            // include it.
            off.Save();
            var all = new TaxCodes { ShowAll = true };
            all.Load();
            Assert.Contains(3.3m, all.Cast<TaxCode>().Select(t => t.TaxRate));
            var active = new TaxCodes();
            active.Load();
            Assert.DoesNotContain(3.3m, active.Cast<TaxCode>().Select(t => t.TaxRate));
            Assert.Contains(8.1m, active.Cast<TaxCode>().Select(t => t.TaxRate));
            // Indexing at 0 must return the same code as the first one enumerated, so both access
            // paths agree on order.
            Assert.Equal(active.Cast<TaxCode>().First().TaxRate, Assert.IsType<TaxCode>(active[0]).TaxRate);
        }

        [Fact]
        public void OrderOfTheContactEditorGetsTheNextNumberItsLineAndTheContact()
        {
            // Contact 1 orders two of product 1 with line status 1; numbering starts at 1000 in
            // the seed.
            var first = NewOrderOfContact(1, 1, 2, 1);
            Assert.True(first.OrderNr >= 1000);
            var second = NewOrderOfContact(1, 2, 1, 1);
            // Two orders created back to back get consecutive numbers.
            Assert.Equal(first.OrderNr + 1, second.OrderNr);

            var loaded = new Order(first.OrderID);
            Assert.Equal(1, loaded.ContactID);
            Assert.Equal(5, loaded.Status);
            var line = Assert.Single(loaded.OrderProducts.Cast<OrderProduct>());
            Assert.Equal(2, line.Quantity);
            // Two units totalling 98.0 means product 1 costs 49.0 each before tax.
            Assert.Equal(98.0, line.Total, 2);
            // The line's gross uses 2.6 %, the rate of tax code 2: 98.0 × 1.026 = 100.548.
            Assert.Equal(98.0 * 1.026, line.TotalInclTax, 2);
            // The cart's grand total equals the single line's net total, 98.0.
            Assert.Equal(98.0, loaded.GrandTotalShoppingCart, 2);
            Assert.True(Order.GetMaxOrderNumber() >= second.OrderNr);
        }

        [Fact]
        public void CardPaymentStartsTheOrderPendingAndOthersNew()
        {
            var card = new Order { PaymentID = (int)Payment.PaymentType.PayByCreditCard };
            card.CreateNewOrder();
            // The card order's status is read straight from SHOP_ORDER, so this checks what
            // CreateNewOrder stored: 2.
            Assert.Equal(2, Convert.ToInt32(Scalar("SELECT status FROM SHOP_ORDER WHERE order_id = @id", new SqlParameter("id", card.OrderID))));
            var invoice = new Order { PaymentID = (int)Payment.PaymentType.PayLater, LanguageID = 3 };
            invoice.CreateNewOrder();
            // A pay-later order starts at status 0, and with language 3 its payment method reads
            // "Invoice".
            Assert.Equal(0, invoice.Status);
            Assert.Equal("Invoice", invoice.PaymentMethod);
        }

        [Fact]
        public void OrderStatusChangesOnlyWhereTheSettingAllowsIt()
        {
            // 045 order admin: Order.ChangeOrderStatus(id, status, userId)
            var order = NewOrderOfContact(2, 3, 1, 3);
            // With the setting allowing edits, the order moves from line status 3 to order status
            // 1.
            Order.ChangeOrderStatus(order.OrderID, 1, 1);
            Assert.Equal(1, new Order(order.OrderID).Status);

            // Turning the setting off makes the next change throw; the finally block turns it back
            // on so later tests still may edit statuses even if an assertion fails.
            Scalar("UPDATE CU_SETTINGS SET cu_value = 'false' WHERE cu_key = 'SHOP_AllowEditOrderStatus'");
            try
            {
                var ex = Assert.Throws<Exception>(() => Order.ChangeOrderStatus(order.OrderID, 3, 1));
                Assert.Equal("Not allowed to change order status", ex.Message);
            }
            finally { Scalar("UPDATE CU_SETTINGS SET cu_value = 'true' WHERE cu_key = 'SHOP_AllowEditOrderStatus'"); }
            // After the refused change the order still holds status 1.
            Assert.Equal(1, new Order(order.OrderID).Status);
        }

        [Fact]
        public void NewOrderStatusIsListedAndRenamingItMovesItsOrders()
        {
            // 045 order status admin: AddNewStatus, then UpdateStatusAndExistingOrders (in a TransactionScope)
            Assert.Throws<Exception>(() => OrderStatus.AddNewStatus(new OrderStatus { name = "" }, 0));
            var status = new OrderStatus { name = Unique("Storniert "), active = true };
            status.id = OrderStatus.AddNewStatus(status, 0);
            Assert.Contains(status.name, OrderStatus.LoadActiveStatuses(0).Select(s => s.name));

            var order = NewOrderOfContact(2, 1, 1, 3);
            // Putting an order on the new status lets CheckExistingOrderWithStatus find it in use.
            Order.ChangeOrderStatus(order.OrderID, status.id.Value, 1);
            Assert.True(Order.CheckExistingOrderWithStatus(status.id.Value));
            status.name = status.name + " alt";
            status.active = false;
            // After renaming and deactivating the status this way, the order that held it reads
            // back with status 0.
            OrderStatus.UpdateStatusAndExistingOrders(status, 0, 0, 1);
            Assert.Equal(0, new Order(order.OrderID).Status);
            Assert.DoesNotContain(status.name, OrderStatus.LoadActiveStatuses(0).Select(s => s.name));
            // The inactive status drops out of the active list but stays in the full one under its
            // new name.
            Assert.Contains(status.name, OrderStatus.LoadAllStatuses(0).Select(s => s.name));
        }

        [Fact]
        public void AddressOfTheLastOrderIsOfferedElseTheContactsOwn()
        {
            // 024 SetAddressHandler / GetAddressHandler: OrderAddress.Save, OrderAddress.GetAddress(contactId, type)
            var order = NewOrderOfContact(2, 1, 1, 3);
            // An address of type 0 is the order's billing address, as BillingAddress confirms
            // below.
            new OrderAddress { OrderID = order.OrderID, AddressTypeID = 0, FirstName = "Ben", LastName = "Beispiel", City = "Thun", PostalCode = "3600" }.Save();
            // GetAddress for contact 2 and type 0 returns the address saved on that contact's
            // latest order.
            var billing = OrderAddress.GetAddress(2, 0);
            Assert.Equal(order.OrderID, billing.OrderID);
            Assert.Equal("Thun", billing.City);
            Assert.Equal("Thun", new Order(order.OrderID).BillingAddress.City);
            // No shipping address was saved, so it reads back with an empty city.
            Assert.Equal("", new Order(order.OrderID).ShippingAddress.City);

            // Contact 1's lookup here returns the contact's own seeded data, Anna in Bern.
            var own = OrderAddress.GetAddress(1, null);
            Assert.Equal("Anna", own.FirstName);
            Assert.Equal("Bern", own.City);
        }

        [Fact]
        public void OrdererBecomesAContactSubscribedToTheNewsletterWhenAsked()
        {
            // 024 SaveOrderHandler: dto.ShippingAddress.SaveOrderNLContact(password, languageId)
            var mail = Unique("kunde") + "@example.com";
            var address = new OrderAddress { FirstName = "Karl", LastName = "Kunde", EMail = mail, City = "Basel", CountryId = 41,
                SalutationId = 1, ContactType = 1, subscribeToNewsletter = true };
            // The returned id names the NL_CONTACT row; with subscribeToNewsletter set, topic 1 is
            // stored as checked for it.
            var id = address.SaveOrderNLContact("geheim", 0);
            Assert.Equal(mail, Convert.ToString(Scalar("SELECT email FROM NL_CONTACT WHERE contact_id = @id", new SqlParameter("id", id))));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @id AND fk_categories_topics_id = 1 AND checked = 1",
                new SqlParameter("id", id))));

            // the same e-mail again is that contact, subscribed once; a deleted contact's e-mail makes a new one, not asked
            address.subscribeToNewsletter = false;
            // Saving the same e-mail again returns the existing contact and adds no second topic
            // row, even with subscription now off.
            Assert.Equal(id, address.SaveOrderNLContact("anders", 0));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @id", new SqlParameter("id", id))));
            // Status 99 on the contact makes the next save create a new contact rather than reuse
            // this one.
            Scalar("UPDATE NL_CONTACT SET fk_contactstatus_id = 99 WHERE contact_id = @id", new SqlParameter("id", id));
            var other = address.SaveOrderNLContact("geheim", 0);
            Assert.NotEqual(id, other);
            // The new contact was saved without subscription, so it has no topic rows.
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @id", new SqlParameter("id", other))));
        }

        [Fact]
        public void PublicOrderLinesAreSavedForTheOrderAndReadBack()
        {
            // 024 public order flow: SimpleOrderProduct.SaveListOfSimpleOrderProducts(products, orderId), GetListOf...
            var order = new Order();
            order.CreateNewOrder();
            var lines = new List<SimpleOrderProduct>
            {
                new SimpleOrderProduct { ProductId = 2, Quantity = 10, Price = 25, Total = 250, TaxTotal = 256.5, ProductName = "Newsletter-Praxis", TaxPercentage = "2.6" }
            };
            SimpleOrderProduct.SaveListOfSimpleOrderProducts(lines, order.OrderID);
            var read = Assert.Single(SimpleOrderProduct.GetListOfSimpleOrderProducts(order.OrderID));
            Assert.Equal("Newsletter-Praxis", read.ProductName);
            Assert.Equal(250, read.Total, 2);
            Assert.Equal("2.6", read.TaxPercentage);
            Assert.Equal(2, read.ProductId);
        }

        [Fact]
        public void CustomerListsItsOrdersAndThePagedListFiltersByContact()
        {
            // 001 contact shop orders (Customer.Orders) and 045 OrdersPerUser (GetPagedOrdersFilteredAndSorted, DateDesc)
            var address = new OrderAddress { FirstName = "Pia", LastName = "Paging", EMail = Unique("pia") + "@example.com", ContactType = 1 };
            // A new contact is created first so its orders are the only ones the filters below can
            // match.
            var contactId = address.SaveOrderNLContact("pw", 0);
            var older = NewOrderOfContact(contactId, 1, 1, 3);
            var newer = NewOrderOfContact(contactId, 3, 1, 3);
            Assert.Single(newer.OrderProducts);

            var customer = new Customer();
            customer.Load(contactId.ToString());
            // Customer.Orders lists the newer order before the older one, and each order
            // contributes one product line.
            Assert.Equal(new[] { newer.OrderID, older.OrderID }, customer.Orders.Cast<Order>().Select(o => o.OrderID).ToArray());
            Assert.Equal(2, customer.OrderProducts.Count);

            // Page 0 filtered to the contact and sorted by date descending holds both orders,
            // newest first, and is marked as the last page.
            var page = Order.GetPagedOrdersFilteredAndSorted(0, false, Order.PossibleSortExpression.DateDesc, contactId: contactId);
            Assert.Equal(new[] { newer.OrderID, older.OrderID }, page.Orders.Select(o => o.OrderID).ToArray());
            Assert.True(page.IsLastPossibleResultList);
            // No order carries number -5, so the filtered page is empty.
            Assert.Empty(Order.GetPagedOrdersFilteredAndSorted(0, contactId: contactId, orderNr: -5).Orders);
        }

        [Fact]
        public void ExchangeRateFallsBackToTheLastStoredOneAndKeepsItForToday()
        {
            // the currency service can't be had: its stand-in has no rate, so the newest stored rate is used
            var source = new Random().Next(100, 100000);
            // The only stored rate, 0.95, is dated long ago, so no rate exists for today.
            Scalar("INSERT INTO SHOP_EXCHANGERATE (sourceCurrency_id, targetCurrency_id, rate, date) VALUES (@s, 2, 0.95, '2020-01-01 00:00:00')",
                new SqlParameter("s", source));
            var converter = new CurrencyConverter { SourceCurrencyID = source, TargetCurrencyID = 2 };
            // With no fresh rate, conversion uses the stored 0.95: 100 × 0.95 = 95.0.
            Assert.Equal(95.0, converter.Convert(100), 6);
            // A second row appears for this source, the fallback rate stored again, so later
            // converters find a rate for today.
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_EXCHANGERATE WHERE sourceCurrency_id = @s", new SqlParameter("s", source))));
            // A new converter for the same pair reads that stored rate, 0.95.
            Assert.Equal(0.95, new CurrencyConverter { SourceCurrencyID = source, TargetCurrencyID = 2 }.Rate, 6);
        }

        [Fact]
        public void ParametersForTheCardPaymentProviderLoseTheirUmlauts()
        {
            // 024 SaveOrderHandler before computing the provider's hash
            Assert.Equal("Mueller Strasse Ueberlingen Sete", ShopSettings.Shop_EncodeParameterValues("Müller Straße Überlingen Sète"));
            // The provider's currency setting is CHF.
            Assert.Equal("CHF", ShopSettings.postfinance_currency);
        }
    }
}
