using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>027's product controls on the public site's product template (templates/products.aspx) with 004's
    /// catalogue, in the CU's preview (the pages are not published, so their links lead to the template): the seed's
    /// page "produkte" (2701: its product pages, the categories Pumpen and Ventile of its container, the data sheets)
    /// and the product pages 2705 (product 1 Kreiselpumpe), 2707 (product 2 Kugelventil) and 2709 (product 4 Pumpenschulung with its
    /// variants 5 and 6).</summary>
    public class Part_027_Tests
    {
        static string Page(int pageId, int lang = 0)
        {
            using (var client = Client()) return Html(client.GetAsync("templates/products.aspx?page_id=" + pageId + "&Lang=" + lang + "&preview=true").Result);
        }

        [Fact]
        public void TheProductPagesShowTheOverviewTheCategoryTheDownloadsAndAProductsDetail()
        {
            string overview = Page(2701);
            Assert.Contains("<a href='/templates/products.aspx?Page_id=2705&Lang=0&preview=true&WebId=2'>Kreiselpumpe</a>", overview);
            Assert.Contains("<h2>Pumpen</h2>", overview);
            Assert.Matches("Page_id=2707[^>]*>Kugelventil</a>\\s*V-200 Anschluss: DN 25", overview);
            Assert.Contains(">Datenblatt Kreiselpumpe</a>", overview);

            string detail = Page(2705);
            Assert.Contains("<h1>Kreiselpumpe</h1>", detail);
            Assert.Contains("P-100 F&uuml;r Wasser bis 90 &deg;C", detail);
            Assert.Contains("Anschluss: DN 25</p>", detail);
            Assert.Contains("Material: Edelstahl</p>", detail);
            Assert.Contains("<p class=\"document\"><a href='/files/product/p-100.pdf'>Datenblatt Kreiselpumpe</a>", detail);
            Assert.Matches("Spannung:\\s*230 V\\s*400 V", detail);
            Assert.Contains("CE-Konformität", detail);
            Assert.Contains("P-100-230 Kreiselpumpe 230 V", detail);
            Assert.Contains("<h1>Centrifugal pump</h1>", Page(2705, 3));
        }

        [Fact]
        public void ATrainingsPageShowsItsOrderInformationAndItsVariantsWithDurationParticipantsAndPrice()
        {
            string detail = Page(2709);
            Assert.Contains("<p class=\"orderinformation\">Anmeldung: bis 10 Tage vor Kursbeginn</p>", detail);
            Assert.Matches("S-300-1 Pumpenschulung 1 Tag, 1 Tag,\\s*1-5 Personen:\\s*CHF 450.00 pro Person</p>", detail);
            Assert.Matches("S-300-2 Pumpenschulung 2 Tage, 2 Tage,\\s*1-5 Personen:\\s*CHF 800.00 pro Person</p>", detail);
            Assert.Matches("2 days,\\s*1-5 persons:\\s*CHF 800.00 per person", Page(2709, 3));

            // a page naming a variant itself shows it without variants: only a main product lists them
            int page = NewObj(Unique("variante"), 3, 2701);
            SetProperty(NewObj("product", 71, page), "Value", "5");
            detail = Page(page);
            Assert.Contains("<h1>Pumpenschulung 1 Tag</h1>", detail);
            Assert.DoesNotContain("class=\"variant\"", detail);
        }

        [Fact]
        public void APageNamingAnUnknownProductSaysSo()
        {
            int page = NewObj(Unique("produkt"), 3, 2701);
            SetProperty(NewObj("product", 71, page), "Value", "999");
            Assert.Contains("<h2>Product not found</h2>", Page(page));
        }
    }
}
