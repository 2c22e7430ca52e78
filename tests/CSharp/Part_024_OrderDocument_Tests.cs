/*
 * Places one order with PDF creation on the seeded template Bestellung and inspects both outputs.
 * The PDF must show the order number as text, and the mail written to the run's mail folder must
 * put its HTML part before the order lines and attach the PDF under a name holding that number.
 */
using System;
using System.Data.SqlClient;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>024's order on a fresh install: the seeded PDF template "Bestellung" renders the page "bestellung" (2480)
    /// with the order's number filled in, and the confirmation mail (aspNetEmail's stand-in, to the pickup folder) carries
    /// its HTML as the first part beside the document.</summary>
    public class Part_024_OrderDocument_Tests
    {
        const string Shop = "WebServices/Public/Shop/";

        [Fact]
        public void AnOrdersDocumentShowsItsNumberAndItsMailOpensWithTheOrdersLines()
        {
            string mail = Unique("doku") + "@example.com";
            int template = Convert.ToInt32(ScalarP("SELECT Id FROM Template_PDF WHERE Name = 'Bestellung'"));
            int number;
            using (var client = Client())
            {
                // The number is fetched first so the document and the attachment name can be
                // checked against it.
                number = int.Parse(new JavaScriptSerializer().Deserialize<string>(Html(client.PostAsync(Shop + "GetNewOrderNumberHandler.ashx", null).Result)));
                var dto = new { LanguageId = 0, OrderNr = number, PaymentID = 2, TotalCosts = 38.6, TotalProductsValue = 29.5, ShippingCostsWithoutTax = 9.0,
                    differentAddress = false, CreatePdf = true, TemplateForBill = template, TaxesByGroup = new object[0],
                    ShippingAddress = new { FirstName = "Dora", LastName = "Doku", Address1 = "Weg 2", City = "Chur", EMail = mail, ContactType = 1, CountryId = 41, SalutationId = 1 },
                    Products = new[] { new { ProductId = 2, Quantity = 2, Price = 14.75, Total = 29.5, ProductName = "Kugelventil" } } };
                var request = new HttpRequestMessage(HttpMethod.Post, Shop + "SaveOrderHandler.ashx?saveNLcontact=1")
                {
                    Content = new StringContent(Uri.EscapeDataString(new JavaScriptSerializer().Serialize(dto)), Encoding.UTF8, "text/plain")
                };
                request.Headers.Add("contactPassword", "geheim");
                Assert.Equal(HttpStatusCode.OK, client.SendAsync(request).Result.StatusCode);
            }
            string pdf = Convert.ToString(Scalar("SELECT o.PDF_Path FROM SHOP_ORDER o JOIN NL_CONTACT c ON c.contact_id = o.contact_id WHERE c.email = @m", new SqlParameter("m", mail)));
            // Tj is the PDF text-showing operator, so the number must appear as a literal string
            // in an uncompressed content stream.
            Assert.Contains("(Bestellung " + number + ") Tj", File.ReadAllText(pdf));

            // Single requires exactly one .eml file addressed to this test's unique address.
            // Removing "=\r\n" undoes quoted-printable soft line breaks, which would otherwise
            // split the searched strings.
            string sent = Directory.GetFiles(Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "mail"), "*.eml").Select(File.ReadAllText)
                .Single(m => m.Contains("To: " + mail + "\r\n")).Replace("=\r\n", "");
            // The boundary token is taken from the multipart Content-Type header.
            string boundary = Regex.Match(sent, "boundary=(\\S+)").Groups[1].Value;
            // The HTML part starts at a boundary line; the comparison ignores case because the
            // header's case may vary.
            int part = sent.IndexOf("\r\n--" + boundary + "\r\ncontent-type: text/html", StringComparison.OrdinalIgnoreCase);
            // part > 0 rules out a missing header (-1). A missing order line also gives -1 and
            // fails the second comparison.
            Assert.True(part > 0 && part < sent.IndexOf("<td>Kugelventil</td><td>2</td><td>29.50</td>"));
            Assert.Contains("filename=Bestellung-" + number + ".pdf", sent);
        }
    }
}
