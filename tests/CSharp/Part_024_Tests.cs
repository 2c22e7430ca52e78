/*
 * Calls the public shop handlers the way the shop's script does and checks their answers and the
 * rows they write. Call posts form fields and requires 200, while the new-contact flow sends the
 * order as URL-escaped JSON with a password header. Orders are found again through a unique
 * comment or e-mail address from Unique. One test builds an order across four handler calls in one
 * session, and the others use a single save call. Error answers are negative codes, some bare and
 * some JSON strings in quotes, and each assertion keeps the exact form.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>024's public shop handlers on the public site (/WebServices/Public/Shop/*.ashx), as the shop's script
    /// calls them: the seed's contacts Anna (1, anna.muster@example.com / Anna2024) and Ben (2), 025's products and
    /// payments (1 in advance, 2 on invoice, 3 credit card) and 024's confirmation mail container.</summary>
    public class Part_024_Tests
    {
        const string Shop = "WebServices/Public/Shop/";

        /// <summary>
        /// Takes alternating names and values; a repeated name keeps its last value, and an odd
        /// count throws on the missing value. It posts them URL-encoded and fails the test on any
        /// status but 200.
        /// </summary>
        static string Call(HttpClient client, string handler, params string[] nameValues)
        {
            var form = new Dictionary<string, string>();
            for (int i = 0; i < nameValues.Length; i += 2) form[nameValues[i]] = nameValues[i + 1];
            var answer = client.PostAsync(Shop + handler, new FormUrlEncodedContent(form)).Result;
            Assert.Equal(HttpStatusCode.OK, answer.StatusCode);
            return answer.Content.ReadAsStringAsync().Result;
        }

        static string Json(object o) { return new JavaScriptSerializer().Serialize(o); }

        /// <summary>
        /// Each call hands out a new number, one above the last, as the next test shows.
        /// </summary>
        static int NewOrderNumber(HttpClient client)
        {
            return int.Parse(new JavaScriptSerializer().Deserialize<string>(Call(client, "GetNewOrderNumberHandler.ashx")));
        }

        /// <summary>
        /// The column name is spliced into the SQL text while the comment goes in as a parameter.
        /// Each comment comes from Unique, so one order matches.
        /// </summary>
        static object Order(string comment, string column)
        {
            return Scalar("SELECT " + column + " FROM SHOP_ORDER WHERE comment = @c", new SqlParameter("c", comment));
        }

        // the newsletter orderer's flow: the order as url-encoded JSON in the body, the new contact's password in a header
        static HttpResponseMessage SaveWithNewContact(HttpClient client, object dto)
        {
            var request = new HttpRequestMessage(HttpMethod.Post, Shop + "SaveOrderHandler.ashx?saveNLcontact=1")
            {
                Content = new StringContent(Uri.EscapeDataString(Json(dto)), Encoding.UTF8, "text/plain")
            };
            request.Headers.Add("contactPassword", "geheim");
            return client.SendAsync(request).Result;
        }

        static object Address(string mail)
        {
            // subscribeToNewsletter is sent with the address.
            return new { FirstName = "Vera", LastName = "Versand", Address1 = "Weg 5", City = "Thun", EMail = mail, ContactType = 1,
                CountryId = 41, SalutationId = 1, subscribeToNewsletter = true };
        }

        [Fact]
        public void LoginAndAddressAnswerTheContactOrAnErrorCode()
        {
            using (var client = Site.Client())
            {
                // A correct login answers the contact as JSON.
                Assert.Equal("{\"ContactId\":1,\"ContactCode\":\"k3v9x2m7q1\"}",
                    Call(client, "LoginHandler.ashx", "email", "anna.muster@example.com", "password", "Anna2024"));
                Assert.Equal("/**/shop.cb(-4)", Call(client, "LoginHandler.ashx", "email", "anna.muster@example.com", "password", "x", "callback", "shop.cb"));
                // An unknown e-mail answers -3, a missing password "-2" as a JSON string.
                Assert.Equal("-3", Call(client, "LoginHandler.ashx", "email", "niemand@example.com", "password", "x"));
                Assert.Equal("\"-2\"", Call(client, "LoginHandler.ashx", "email", "anna.muster@example.com"));

                // without an address type: the contact's own address
                var own = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(
                    Call(client, "GetAddressHandler.ashx", "email", "anna.muster@example.com", "password", "Anna2024"));
                Assert.Equal("Anna", own["FirstName"]);
                Assert.Equal("Bern", own["City"]);
                // Asking for an address type with a wrong password also answers -4.
                Assert.Equal("-4", Call(client, "GetAddressHandler.ashx", "email", "anna.muster@example.com", "password", "x", "addressType", "1"));

                // a customer's address is saved under its contact id
                string street = Unique("Gasse ");
                // SetAddress takes one JSON field, data, holding the login and the address.
                Assert.Equal("\"0\"", Call(client, "SetAddressHandler.ashx", "data", Json(new {
                    email = "extranet@example.com", password = "Extranet2024", address = new { AddressTypeID = 1, FirstName = "Erich", Address1 = street } })));
                // The saved row carries the customer number 3 for this login.
                Assert.Equal("3", Convert.ToString(Scalar("SELECT customerNr FROM SHOP_ORDERADDRESS WHERE address_1 = @a", new SqlParameter("a", street))));
                Assert.Equal("\"-4\"", Call(client, "SetAddressHandler.ashx", "email", "extranet@example.com", "password", "x", "address", "{}"));
                Assert.Equal("\"-2\"", Call(client, "SetAddressHandler.ashx", "email", "extranet@example.com"));
            }
        }

        [Fact]
        public void OrderBuiltInTheSessionIsSavedWithItsAddressesAndLines()
        {
            string comment = Unique("Sitzung ");
            // A cookie container keeps the session cookie, so the four calls below work on the
            // same order. Their order is required: start, address, product, confirm.
            using (var client = Site.Client(false, new CookieContainer()))
            {
                Assert.Equal("\"0\"", Call(client, "StartOrderSavingHandler.ashx", "SaveOrderDTO",
                    Json(new { ContactId = 2, LanguageId = 3, OrderNr = 0, PaymentID = 2, TotalCosts = 103.1, Comment = comment })));
                Assert.Equal("\"0\"", Call(client, "AddAddressOnOrderSavingHandler.ashx", "address",
                    Json(new { AddressTypeID = 1, FirstName = "Ben", LastName = "Beispiel", Address1 = "Hauptgasse 1", City = "Bern" })));
                Assert.Equal("\"0\"", Call(client, "AddProductOnOrderSavingHandler.ashx", "product",
                    Json(new { ProductId = 1, Quantity = 2, Price = 49, Total = 98, ProductName = "Editorial handbook", TaxPercentage = "2.6" })));
                string answer = Call(client, "ConfirmOrderSavingHandler.ashx", "callback", "done");

                // no number was asked for first: the answer is the number the order got
                Assert.Equal("done(\"" + Order(comment, "orderNr") + "\")", answer);
            }
            var id = new SqlParameter("id", Convert.ToInt32(Order(comment, "order_id")));
            Assert.Equal(2, Convert.ToInt32(Order(comment, "contact_id")));
            Assert.Equal(0, Convert.ToInt32(Order(comment, "status")));
            // The product line is stored under its name with quantity 2.
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT SUM(quantity) FROM SHOP_ORDER_PRODUCT WHERE order_id = @id AND attribute = 'Editorial handbook'", id)));
            // the shipping address is the billing address too
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_ORDERADDRESS WHERE order_id = @id AND address_1 = 'Hauptgasse 1'",
                new SqlParameter("id", id.Value))));

            // a new session holds no order
            using (var client = Site.Client())
                Assert.Equal("\"-2\"", Call(client, "ConfirmOrderSavingHandler.ashx"));
        }

        [Fact]
        public void OrderKeepsTheNumberHandedOutBeforeOrAnswersTheOneItGot()
        {
            using (var client = Site.Client())
            {
                int number = NewOrderNumber(client);
                // Consecutive calls hand out consecutive numbers.
                Assert.Equal(number + 1, NewOrderNumber(client));

                string comment = Unique("Nummer ");
                var dto = new { ContactId = 1, LanguageId = 0, OrderNr = NewOrderNumber(client), PaymentID = 1, TotalCosts = 49, Comment = comment,
                    ShippingAddress = new { FirstName = "Anna", City = "Bern" },
                    Products = new[] { new { ProductId = 1, Quantity = 1, Price = 49, Total = 49, ProductName = "Handbuch Redaktion" } } };
                Assert.Equal("\"0\"", Call(client, "SaveOrderHandler.ashx", "SaveOrderDTO", Json(dto)));
                // A number handed out and not yet used is stored as given.
                Assert.Equal(dto.OrderNr, Convert.ToInt32(Order(comment, "orderNr")));

                // a number that an order has already: the order gets the next one and says so
                string stale = Unique("Alt ");
                // Reusing that number makes the handler store the order under another number and
                // answer it as a JSON string.
                string answer = Call(client, "SaveOrderHandler.ashx", "SaveOrderDTO", Json(new { ContactId = 1, OrderNr = dto.OrderNr, Comment = stale, ShippingAddress = new { City = "Bern" } }));
                Assert.Equal("\"" + Order(stale, "orderNr") + "\"", answer);

                // an order without its shipping address is refused before anything is saved
                string broken = Unique("Ohne ");
                // Without a shipping address the answer is -1, and no order with this comment
                // exists afterwards.
                Assert.Equal("\"-1\"", Call(client, "SaveOrderHandler.ashx", "SaveOrderDTO", Json(new { ContactId = 1, Comment = broken })));
                Assert.Null(Order(broken, "order_id"));
            }
        }

        [Fact]
        public void NewsletterOrdererBecomesAContactAndIsMailedTheConfirmation()
        {
            string mail = Unique("vera") + "@example.com";
            // A function, so each order fetches a new number from the client it is given.
            Func<HttpClient, object> order = client => new { LanguageId = 0, OrderNr = NewOrderNumber(client), PaymentID = 2, TotalCosts = 38.6,
                TotalProductsValue = 29.5, differentAddress = false, TaxesByGroup = new object[0], ShippingAddress = Address(mail),
                Products = new[] { new { ProductId = 2, Quantity = 1, Price = 29.5, Total = 29.5, ProductName = "Newsletter-Praxis" } } };
            using (var client = Site.Client())
            {
                var answer = SaveWithNewContact(client, order(client));
                Assert.Equal(HttpStatusCode.OK, answer.StatusCode);
                // A first order by a new contact answers an empty body.
                Assert.Equal("", answer.Content.ReadAsStringAsync().Result);
            }
            var contactId = Convert.ToInt32(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @m", new SqlParameter("m", mail)));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_ORDER WHERE contact_id = @c", new SqlParameter("c", contactId))));
            // The mail is found by recipient, sender and subject together.
            string body = Convert.ToString(Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE recipient = @m AND sender = 'shop@example.com' AND subject = 'Ihre Bestellung'",
                new SqlParameter("m", mail)));
            Assert.Contains("Vielen Dank", body);
            Assert.Contains("<td>Newsletter-Praxis</td><td>1</td><td>29.50</td>", body);

            // a second order under that e-mail makes no contact: it is the order of the customer's login
            using (var client = Site.Client())
            {
                // The second order goes through the same header flow. The login with the header's
                // password then returns the contact created by the first order.
                Assert.Equal(HttpStatusCode.OK, SaveWithNewContact(client, order(client)).StatusCode);
                Assert.StartsWith("{\"ContactId\":" + contactId + ",", Call(client, "LoginHandler.ashx", "email", mail, "password", "geheim"));
            }
            // Still one contact but two orders for it.
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_CONTACT WHERE email = @m", new SqlParameter("m", mail))));
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SHOP_ORDER WHERE contact_id = @c", new SqlParameter("c", contactId))));
        }

        [Fact]
        public void CardPaymentWaitsForTheProviderWhoseStandInAnswersUnpaid()
        {
            string mail = Unique("karte") + "@example.com";
            using (var client = Site.Client())
            {
                // PaymentID 3 with OrderNr 0 makes the handler answer a form for the card provider
                // in place of an empty body.
                var dto = new { LanguageId = 0, OrderNr = 0, PaymentID = 3, TotalCosts = 52.27, differentAddress = false, ShippingAddress = Address(mail),
                    BillingAddress = new { FirstName = "Jürg", LastName = "Käufer", Address1 = "Bahnhofstraße 5", City = "Zürich" },
                    Products = new[] { new { ProductId = 2, Quantity = 1, Price = 29.5, Total = 29.5 } } };
                var answer = SaveWithNewContact(client, dto);
                var form = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(answer.Content.ReadAsStringAsync().Result);
                var saved = (Dictionary<string, object>)form["Dto"];
                // the form for the provider: the total rounded to 0.05, the names without umlauts, the signature
                Assert.Equal(52.25m, Convert.ToDecimal(saved["TotalCosts"]));
                Assert.Equal("Kaeufer", ((Dictionary<string, object>)saved["BillingAddress"])["LastName"]);
                // The signature is 40 uppercase hex digits.
                Assert.Matches("^[0-9A-F]{40}$", (string)form["Hash"]);
                int orderId = Convert.ToInt32(saved["OrderId"]);
                var order = new SqlParameter("id", orderId);
                // The order is saved before payment with status 2.
                Assert.Equal(2, Convert.ToInt32(Scalar("SELECT status FROM SHOP_ORDER WHERE order_id = @id", order)));

                // the provider's return with a signature of its own: the stand-in answers unpaid, the order stays pending
                var paid = client.GetAsync(Shop + "SaveOrderHandler.ashx?paymentSuccess=1&orderID=" + orderId + "-1&STATUS=9&amount=52.25&currency=CHF&PAYID=7&SHASIGN=0A1B").Result;
                // This return answers 500; the order keeps status 2 and no mail is sent.
                Assert.Equal(HttpStatusCode.InternalServerError, paid.StatusCode);
                Assert.Equal(2, Convert.ToInt32(Scalar("SELECT status FROM SHOP_ORDER WHERE order_id = @id", new SqlParameter("id", orderId))));
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM FORM_SENT_MESSAGES WHERE recipient = @m", new SqlParameter("m", mail))));

                // the provider reports a failed payment: on to the failure page
                var failed = client.GetAsync(Shop + "SaveOrderHandler.ashx?paymentSuccess=0&orderID=" + orderId + "-1").Result;
                // A failed payment answers 301 to a page with failMessage in its query.
                Assert.Equal(HttpStatusCode.MovedPermanently, failed.StatusCode);
                Assert.Contains("failMessage=", failed.Headers.Location.OriginalString);
            }
        }

        [Fact]
        public void OrderDocumentIsMadeFromItsTemplateAndGivenToALoggedInCustomer()
        {
            // a PDF template whose page is the public start page, saved to the run's data folder as "Rechnung-<number>"
            string folder = Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? Path.GetTempPath(), "data");
            // SELECT @@IDENTITY after the insert returns the new template's id. The document path
            // points at the public start page, and {{OrderNr}} in the file name is replaced by the
            // order's number, so order 1005 is saved as Rechnung-1005.pdf.
            var template = Convert.ToInt32(Scalar("INSERT INTO Template_PDF (Name, DocumentPath, SaveFolder, SaveFilename) VALUES ('Rechnung', @d, @f, 'Rechnung-{{OrderNr}}'); SELECT @@IDENTITY",
                new SqlParameter("d", Site.BaseUrl + "/templates/start.aspx"), new SqlParameter("f", folder)));
            string comment = Unique("Pdf ");
            using (var client = Site.Client())
            {
                Call(client, "SaveOrderHandler.ashx", "SaveOrderDTO", Json(new { ContactId = 1, Comment = comment, ShippingAddress = new { City = "Bern" },
                    CreatePdf = true, TemplateForBill = template }));
                var id = Convert.ToInt32(Order(comment, "order_id"));
                string pdf = Path.Combine(folder, "Rechnung-" + Order(comment, "orderNr") + ".pdf");
                // The order stores the full path of its document.
                Assert.Equal(pdf, Convert.ToString(Order(comment, "PDF_Path")));
                Assert.StartsWith("%PDF", File.ReadAllText(pdf));

                // The handler answers the path as a JSON string to the order's own customer.
                Assert.Equal(Json(pdf), Call(client, "GetPdfHandler.ashx", "email", "anna.muster@example.com", "password", "Anna2024", "orderId", id.ToString()));
                // A wrong password answers -4.
                Assert.Equal("\"-4\"", Call(client, "GetPdfHandler.ashx", "email", "anna.muster@example.com", "password", "x", "orderId", id.ToString()));
                // another customer's login gets no document of an order that is not theirs
                Assert.Equal("\"-5\"", Call(client, "GetPdfHandler.ashx", "email", "extranet@example.com", "password", "Extranet2024", "orderId", id.ToString()));
                // A non-numeric order id answers -6, and leaving out the id answers -2.
                Assert.Equal("\"-6\"", Call(client, "GetPdfHandler.ashx", "email", "anna.muster@example.com", "password", "Anna2024", "orderId", "x"));
                Assert.Equal("\"-2\"", Call(client, "GetPdfHandler.ashx", "email", "anna.muster@example.com", "password", "Anna2024"));
            }
        }
    }
}
