/*
 * Exercises the shop admin pages of the back end with a cookie-keeping client. Admin logs in only
 * when a probe request is redirected to Login.aspx. Post replays the scraped form of the previous
 * page with changes and returns the rendered HTML. Each test chains a GET and postbacks of named
 * buttons, checking both the markup and rows read with Scalar from the SHOP_ tables. The article
 * test keeps the id of the product it creates for the later tabs. The orders test writes an order
 * through the Renmenex.Shop classes before viewing it over HTTP.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Net;
using System.Net.Http;
using System.Text;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>045's shop admin screens in the CU back end (/ContentUpdate/tool/ShopAdmin/), driven as the browser does
    /// (a GET, then the postback of a button with the page's view state), logged in as admin where the back end asks;
    /// on 025's seed shop (products 1-3, tax codes 8.1 and 2.6, the manufacturer "Muster AG").</summary>
    public class Part_045_Tests
    {
        const string Tool = "ContentUpdate/tool/";
        /// <summary>
        /// Shop pages sit below the tool folder, so Shop extends Tool.
        /// </summary>
        const string Shop = Tool + "ShopAdmin/";

        /// <summary>a client of the back end, logged in as admin when the back end sends it to its login</summary>
        static HttpClient Admin()
        {
            // The probe checks for a 302 itself, so this client must not follow redirects. The new
            // CookieContainer keeps the session and login cookies for every later call on the
            // returned client.
            var client = Site.Client(false, new CookieContainer());
            var probe = client.GetAsync(Shop + "ShopFieldsAdmin.aspx?tab=3").Result;
            // Only a redirect to Login.aspx triggers a login. Any other answer, e.g. 200, means
            // the client can be used as it is.
            if (probe.StatusCode == HttpStatusCode.Found && probe.Headers.Location.OriginalString.Contains("Login.aspx"))
            {
                string login = Html(client.GetAsync(Tool + "Login.aspx").Result);
                // The login post is waited on but its response is not checked.
                client.PostAsync(Tool + "Login.aspx", new FormUrlEncodedContent(Form(login,
                    "Login1$UserName", "admin", "Login1$Password", "admin", "Login1$LoginButton", "Login"))).Wait();
            }
            return client;
        }

        /// <summary>
        /// Returns the body as a string rather than the response, so its result can be passed
        /// straight on as the page of the next Post.
        /// </summary>
        static string Post(HttpClient client, string url, string page, params string[] changes)
        {
            return Html(client.PostAsync(url, new FormUrlEncodedContent(Form(page, changes))).Result);
        }

        [Fact]
        public void MasterDataIsListedAndSavedOnItsTab()
        {
            using (var client = Admin())
            {
                // tab 3: the tax codes
                string url = Shop + "ShopFieldsAdmin.aspx?tab=3&obj_id=2";
                string page = Html(client.GetAsync(url).Result);
                // The seed's 8.1 tax code is rendered with two decimals.
                Assert.Contains("8.10", page);
                Assert.Contains("TaxAdminControl$TaxRateTextBox", page);
                // The count is taken before the save, so the check holds even if 7.7 codes exist
                // already: one save must add exactly one row.
                long before = Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_TAXCODE WHERE taxRate = 7.7 AND status = 1"));
                Post(client, url, page, "TaxAdminControl$TaxRateTextBox", "7.7", "TaxAdminControl$StatusDropDownList", "1",
                    "TaxAdminControl$SaveButton", "Speichern");
                Assert.Equal(before + 1, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_TAXCODE WHERE taxRate = 7.7 AND status = 1")));

                // tab 2: a manufacturer; picking one in the list fills the form
                url = Shop + "ShopFieldsAdmin.aspx?tab=2&obj_id=2";
                page = Html(client.GetAsync(url).Result);
                string name = Unique("Hersteller ", 6);
                page = Post(client, url, page, "ManufacturerAdminControl$ManufacturerTextBox", name, "ManufacturerAdminControl$SaveButton", "Speichern");
                // The new name is checked both in the returned list and in the table.
                Assert.Contains(name, page);
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_MANUFACTURER WHERE manufacturer = @n", new SqlParameter("n", name))));
                // The grid's Select$0 argument picks row 0, which the assert expects to be the
                // seeded Muster AG.
                page = Post(client, url, page, "__EVENTTARGET", "ManufacturerAdminControl$ManufacturerGrid", "__EVENTARGUMENT", "Select$0");
                Assert.Contains("value=\"Muster AG\"", page);

                // delete without a manufacturer picked: the form is cleared first, so no question is asked
                page = Post(client, url, page, "ManufacturerAdminControl$CancelButton", "Abbrechen");
                // With the form already cleared, Delete renders no popup, and Muster AG is still
                // in the table afterwards.
                page = Post(client, url, page, "ManufacturerAdminControl$DeleteButton", "Löschen");
                Assert.DoesNotContain("ManufacturerAdminControl_DeletePopUp", page);
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_MANUFACTURER WHERE manufacturer = 'Muster AG'")));
            }
        }

        [Fact]
        public void ArticleIsSavedWithItsTextsAndScaledPrices()
        {
            using (var client = Admin())
            {
                // Opened without prod_id the form is empty, so Save inserts a new article.
                string url = Shop + "ProductAdmin.aspx?obj_id=2";
                string page = Html(client.GetAsync(url).Result);
                string nr = Unique("T-", 6);
                Post(client, url, page, "ArticleAdminControl$ArtNrTextBox", nr, "ArticleAdminControl$PriceTextBox", "12.5",
                    "ArticleAdminControl$TitleTextBox", "Testartikel " + nr, "ArticleAdminControl$MwStDropDownList", "2",
                    "ArticleAdminControl$SaveButton", "Speichern");
                // The article is found by its unique number. The price is compared to 12.5 at two
                // decimal places.
                int id = Convert.ToInt32(Scalar("SELECT product_id FROM SHOP_PRODUCT WHERE productNr = @nr", new SqlParameter("nr", nr)));
                Assert.Equal(12.5, Convert.ToDouble(Scalar("SELECT price FROM SHOP_PRODUCT WHERE product_id = @id", new SqlParameter("id", id))), 2);
                // The title is stored as description1 for language 0.
                Assert.Equal("Testartikel " + nr, Convert.ToString(Scalar("SELECT description1 FROM SHOP_PRODUCTDESCRIPTION WHERE product_id = @id AND language_id = 0",
                    new SqlParameter("id", id))));

                // the article opened, New empties the form: the next Save makes a second article and leaves it as it was
                string opened = Shop + "ProductAdmin.aspx?prod_id=" + id + "&obj_id=2";
                page = Html(client.GetAsync(opened).Result);
                Assert.Contains("value=\"" + nr + "\"", page);
                // New must clear the fields, the article number included.
                page = Post(client, opened, page, "ArticleAdminControl$NewButton", "Neu");
                Assert.DoesNotContain("value=\"" + nr + "\"", page);
                string second = Unique("T-", 6);
                Post(client, opened, page, "ArticleAdminControl$ArtNrTextBox", second, "ArticleAdminControl$PriceTextBox", "7",
                    "ArticleAdminControl$TitleTextBox", "Zweitartikel", "ArticleAdminControl$SaveButton", "Speichern");
                // The first article still reads nr|12.5 after the second save, so Save after New
                // inserted instead of overwriting.
                Assert.Equal(nr + "|12.5", Convert.ToString(Scalar("SELECT productNr || '|' || price FROM SHOP_PRODUCT WHERE product_id = @id", new SqlParameter("id", id))));
                // The second number belongs to a different product id.
                Assert.NotEqual(id, Convert.ToInt32(Scalar("SELECT product_id FROM SHOP_PRODUCT WHERE productNr = @nr", new SqlParameter("nr", second))));

                // an article number nobody has
                page = Html(client.GetAsync(url).Result);
                // The search image button is posted as .x/.y coordinates from a freshly loaded
                // page, and a number just made by Unique finds nothing.
                page = Post(client, url, page, "ArticleAdminControl$ArtNrTextBox", Unique("X-", 6),
                    "ArticleAdminControl$ArtNrSearchButton.x", "1", "ArticleAdminControl$ArtNrSearchButton.y", "1");
                Assert.Contains("Kein Datensatz", page);

                // tab 1: a price from 10 pieces
                url = Shop + "ProductAdmin.aspx?tab=1&prod_id=" + id + "&obj_id=2";
                page = Html(client.GetAsync(url).Result);
                // Opened with prod_id, the scaled price tab shows the new article's number.
                Assert.Contains(nr, page);
                // Quantity 10 at price 11 must become one SHOP_QUANTITYPRICING row and show as
                // 11.00 on the returned page.
                page = Post(client, url, page, "ScaledPriceAdminControl$QuantityTextBox", "10", "ScaledPriceAdminControl$PriceTextBox", "11",
                    "ScaledPriceAdminControl$SaveButton", "Speichern");
                Assert.Equal(11.0, Convert.ToDouble(Scalar("SELECT price FROM SHOP_QUANTITYPRICING WHERE product_id = @id AND quantity = 10",
                    new SqlParameter("id", id))), 2);
                Assert.Contains("11.00", page);
            }
        }

        [Fact]
        public void ShopFieldsOpenFromAnEmptyObjectAndACategoryDeleteGivesBackTheLists()
        {
            using (var client = Admin())
            {
                // a tab link of the page opened without obj_id carries it empty: the units of language 0
                Assert.Contains("Packung", Html(client.GetAsync(Shop + "ShopFieldsAdmin.aspx?tab=4&obj_id=").Result));

                // Delete, then OK: the popup closes and the language and status lists are back
                string url = Shop + "ShopFieldsAdmin.aspx?tab=0&obj_id=2";
                // Delete opens the confirmation popup, and OK is then posted by name from the page
                // Delete returned.
                string page = Post(client, url, Html(client.GetAsync(url).Result), "CategoriesAdminControl$DeleteButton", "Löschen");
                page = Post(client, url, page, "CategoriesAdminControl$DeleteOKButton", "OK");
                Assert.DoesNotContain("CategoriesAdminControl_DeletePopUp", page);
                // Both dropdowns are rendered again once the popup closes.
                Assert.Contains("CategoriesAdminControl$LanguageDropDownList", page);
                Assert.Contains("CategoriesAdminControl$StatusDropDownList", page);
            }
        }

        [Fact]
        public void ScaledPriceDeleteWithNoRowPickedAndASearchWithACategoryTickedOff()
        {
            using (var client = Admin())
            {
                // Delete, then OK with no price picked: the popup closes, nothing is deleted
                string url = Shop + "ProductAdmin.aspx?tab=1&prod_id=1&obj_id=2";
                // Delete is posted straight after the GET, so no scaled price row has been
                // selected.
                string page = Post(client, url, Html(client.GetAsync(url).Result), "ScaledPriceAdminControl$DeleteButton", "Löschen");
                Assert.DoesNotContain("ScaledPriceAdminControl_DeletePopUp", Post(client, url, page, "ScaledPriceAdminControl$DeleteOKButton", "OK"));

                // a category ticked and ticked off again leaves "?" in the search's field: the search is not narrowed
                url = Shop + "ProductAdmin.aspx?obj_id=2";
                // A first search post opens the search dialog, whose fields the second post fills.
                page = Post(client, url, Html(client.GetAsync(url).Result), "ArticleAdminControl$SearchButton", "Suchen");
                // SelectedValues is set to "?" as after a tick and an untick, and B-100 still
                // finds Handbuch Redaktion, so "?" does not act as a category filter.
                Assert.Contains("Handbuch Redaktion", Post(client, url, page, "ArticleAdminControl$ArtNrSearchTextBox", "B-100",
                    "ArticleAdminControl$SCatO$SelectedValues", "?", "ArticleAdminControl$SearchDialogButton", "Suchen"));
            }
        }

        [Fact]
        public void OrdersOfAContactAreListedWithTheirLines()
        {
            // The order is made through the library, not the site: CreateNewOrder, then contact 2
            // and a unique comment, then SaveOrder. Its line is saved with the order.OrderID read
            // afterwards.
            var order = new Renmenex.Shop.Order();
            order.CreateNewOrder();
            order.ContactID = 2;
            order.Comment = Unique("Kontaktbestellung ", 6);
            order.SaveOrder();
            Renmenex.Shop.SimpleOrderProduct.SaveListOfSimpleOrderProducts(new List<Renmenex.Shop.SimpleOrderProduct> {
                new Renmenex.Shop.SimpleOrderProduct { ProductId = 3, Quantity = 1, Price = 480, Total = 480, ProductName = "Redaktionskurs" } }, order.OrderID);

            using (var client = Admin())
            {
                // ContactID selects whose orders are listed, and the contact's tab bar is rendered
                // with them.
                string page = Html(client.GetAsync(Shop + "OrdersPerUser.aspx?ContactID=2").Result);
                Assert.Contains(order.Comment, page);
                Assert.Contains("ContactTabBar", page);

                // LoadOrders is called as a page method with a JSON body giving contactId 2 and
                // index 0.
                var json = new StringContent("{\"contactId\":2,\"index\":0}", Encoding.UTF8, "application/json");
                Assert.Contains(order.Comment, Html(client.PostAsync(Shop + "OrdersPerUser.aspx/LoadOrders", json).Result));
                // GetProducts is called with GET, the order id in the query and an empty
                // application/json body, and its answer names the order's product.
                var lines = new HttpRequestMessage(HttpMethod.Get, Shop + "OrdersPerUser.aspx/GetProducts?orderId=" + order.OrderID);
                lines.Content = new StringContent("", Encoding.UTF8, "application/json");
                Assert.Contains("Redaktionskurs", Html(client.SendAsync(lines).Result));

                // without a contact: no orders
                Assert.Contains("var shopOrders = {\"orders\":[],\"isLastPossibleResultList\":true}", Html(client.GetAsync(Shop + "OrdersPerUser.aspx").Result));
            }
        }
    }
}
