/*
 * Places an order through the public save handler with a new contact and checks what a fresh
 * install renders for it: the PDF made from the seeded template Bestellung, the confirmation
 * mail's labels and totals, and the accept and decline URLs handed to card payment. Orders are
 * posted as URL-escaped JSON with the new contact's password in a header, and results are read
 * back from the database by the unique e-mail address.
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
    /// <summary>024's order confirmation on what a fresh install holds (db/seed.sql, 024): the labels of the shop's
    /// containers in the mail, the PDF template "Bestellung", the order summary's pages and the card provider's
    /// return addresses on this machine.</summary>
    public class Part_024_Confirmation_Tests
    {
        const string Shop = "WebServices/Public/Shop/";

        static HttpResponseMessage SaveWithNewContact(HttpClient client, object dto)
        {
            // The order travels as URL-escaped JSON in a text/plain body rather than as form
            // fields.
            var request = new HttpRequestMessage(HttpMethod.Post, Shop + "SaveOrderHandler.ashx?saveNLcontact=1")
            {
                Content = new StringContent(Uri.EscapeDataString(new JavaScriptSerializer().Serialize(dto)), Encoding.UTF8, "text/plain")
            };
            // This header supplies the password of the contact created from the shipping address.
            request.Headers.Add("contactPassword", "geheim");
            return client.SendAsync(request).Result;
        }

        static object Address(string mail)
        {
            return new { FirstName = "Rita", LastName = "Rechnung", Address1 = "Gasse 7", City = "Biel", EMail = mail, ContactType = 1, CountryId = 41, SalutationId = 1 };
        }

        [Fact]
        public void AnOrderGetsItsDocumentAndAConfirmationWithTheShopsLabels()
        {
            string mail = Unique("rita") + "@example.com";
            int template = Convert.ToInt32(ScalarP("SELECT Id FROM Template_PDF WHERE Name = 'Bestellung'"));
            using (var client = Client())
            {
                // the order number the shop's script gets first
                int number = int.Parse(new JavaScriptSerializer().Deserialize<string>(Html(client.PostAsync(Shop + "GetNewOrderNumberHandler.ashx", null).Result)));
                var answer = SaveWithNewContact(client, new { LanguageId = 0, OrderNr = number, PaymentID = 2, TotalCosts = 41.7, TotalProductsValue = 29.5,
                    ShippingCostsWithoutTax = 9.0, differentAddress = false, CreatePdf = true, TemplateForBill = template,
                    TaxesByGroup = new[] { new { VAT = 8.1, TotalPrice = 3.12 } }, ShippingAddress = Address(mail),
                    Products = new[] { new { ProductId = 2, Quantity = 1, Price = 29.5, Total = 29.5, ProductName = "Newsletter-Praxis" } } });
                Assert.Equal(HttpStatusCode.OK, answer.StatusCode);
            }
            var contact = new SqlParameter("m", mail);
            // The document path is found through the contact that the unique e-mail address
            // created.
            string pdf = Convert.ToString(Scalar("SELECT o.PDF_Path FROM SHOP_ORDER o JOIN NL_CONTACT c ON c.contact_id = o.contact_id WHERE c.email = @m", contact));
            // "%PDF" is the header every PDF file starts with.
            Assert.StartsWith("%PDF", File.ReadAllText(pdf));
            string body = Convert.ToString(Scalar("SELECT body FROM FORM_SENT_MESSAGES WHERE recipient = @m", new SqlParameter("m", mail)));
            // The mail formats the posted figures with two decimals: 9.0 becomes 9.00 and 41.7
            // becomes Total: 41.70. The tax row's label is built from the VAT rate 8.1.
            Assert.Contains("<tr><td>Versandkosten</td><td>9.00</td></tr>", body);
            Assert.Contains("<tr><td>MwSt. 8.1%</td><td>3.12</td></tr>", body);
            Assert.Contains("Total: 41.70", body);
            Assert.Contains("<h4>Rechnungsadresse / Lieferadresse</h4>", body);
        }

        [Fact]
        public void TheCardProviderIsSentToThisMachineAndADeclineToTheSummarysPage()
        {
            using (var client = Client())
            {
                var answer = SaveWithNewContact(client, new { LanguageId = 0, OrderNr = 0, PaymentID = 3, TotalCosts = 29.5, differentAddress = false,
                    ShippingAddress = Address(Unique("karte") + "@example.com"), BillingAddress = new { FirstName = "Rita", LastName = "Rechnung", Address1 = "Gasse 7", City = "Biel" },
                    Products = new[] { new { ProductId = 2, Quantity = 1, Price = 29.5, Total = 29.5 } } });
                var form = new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(answer.Content.ReadAsStringAsync().Result);
                // Both return addresses are built from the site's own base URL, so the provider
                // sends the customer back to this machine.
                Assert.Equal(BaseUrl + "/" + Shop + "SaveOrderHandler.ashx?paymentSuccess=1&languageId=0", form["AcceptUrl"]);
                Assert.Equal(BaseUrl + "/" + Shop + "SaveOrderHandler.ashx?paymentSuccess=0&languageId=0", form["DeclineUrl"]);

                var declined = client.GetAsync(Shop + "SaveOrderHandler.ashx?paymentSuccess=0&languageId=0").Result;
                // A decline answers 301 to the start page, with the failure text as a query value.
                Assert.Equal(HttpStatusCode.MovedPermanently, declined.StatusCode);
                // The Location is URL-decoded before comparing because the message in it is
                // escaped.
                Assert.Contains("/templates/start.aspx?failMessage=Die Zahlung ist fehlgeschlagen.", WebUtility.UrlDecode(declined.Headers.Location.OriginalString));
            }
        }
    }
}
