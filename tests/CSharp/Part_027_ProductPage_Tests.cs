using System;
using System.Linq;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>A new product's page on the public product pages (027 on 004's catalogue, templates/products.aspx in the
    /// preview), made in the back end: the product in 023's ProductDetails.aspx, its page under "produkte" (2701) and the
    /// page's product object (class 71) in 013's NewObject.aspx and properties.aspx; and product 1's seeded data sheet.</summary>
    public class Part_027_ProductPage_Tests
    {
        /// <summary>The new object's properties page (NewObject.aspx's redirect) and its id.</summary>
        static Tuple<string, int> NewObject(HttpClient client, int parentId, string name, string classId)
        {
            var made = PostBack(client, "ContentUpdate/tool/NewObject.aspx?obj_id=" + parentId, "NameTextBox", name, "ClassDropDown", classId,
                "Position", "ChildCheckBox", "NewObjectButton", "OK");
            string url = made.Headers.Location.OriginalString.TrimStart('/');
            return Tuple.Create(url, int.Parse(Regex.Match(url, "[?&]obj_id=(\\d+)").Groups[1].Value));
        }

        /// <summary>Saves the properties (name, value, ...) on the object's properties page.</summary>
        static void Properties(HttpClient client, string url, params string[] nameValues)
        {
            string page = Html(client.GetAsync(url).Result);
            var f = Fields(page);
            foreach (string button in f.Keys.Where(k => k.EndsWith("Button")).ToList()) f.Remove(button);
            for (int i = 0; i < nameValues.Length; i += 2)
                f["PropertyRepeater$" + Regex.Match(page, "PropertyRepeater_(ctl\\d+)_PropertyLabel(_\\d+)?\" for=\"" + nameValues[i] + "\"").Groups[1].Value + "$PropertyTextBox"] = nameValues[i + 1];
            f["SaveButton"] = "Speichern";
            Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result);
        }

        static string Preview(HttpClient client, int pageId)
        {
            return Html(client.GetAsync("templates/products.aspx?page_id=" + pageId + "&preview=true").Result);
        }

        [Fact]
        public void ANewProductGetsItsPageOnTheOverviewAndAPlainPageBesideItLeavesTheOverviewStanding()
        {
            string nr = Unique("F-", 6), name = Unique("Filterpumpe ", 6);
            using (var client = Admin())
            {
                PostBack(client, "ContentUpdate/tool/Product/ProductDetails.aspx", "ctrlBasic$txtProductNr", nr, "ctrlBasic$txtProductName", name,
                    "ctrlBasic$cbActive", "on", "ctrlBasic$cbProduct", "on", "ctrlBasic$btnSave", "Speichern");
                string product = Convert.ToString(ScalarP("SELECT PROD_base_Product_id FROM PROD_base_Product WHERE product_nr = @p0", nr));

                var page = NewObject(client, 2701, Unique("produkt"), "3");
                Properties(client, page.Item1, "Caption", name, "Template", "/templates/products.aspx");
                // a page offers the product object among its classes
                Assert.Contains("<option value=\"71\">Product</option>", Html(client.GetAsync("ContentUpdate/tool/NewObject.aspx?obj_id=" + page.Item2).Result));
                Properties(client, NewObject(client, page.Item2, "product", "71").Item1, "Value", product);
                NewObject(client, 2701, Unique("info"), "3");

                Assert.Contains("<li><a href='/templates/products.aspx?Page_id=" + page.Item2 + "&Lang=0&preview=true&WebId=2'>" + name + "</a></li>", Preview(client, 2701));
                Assert.Contains("<h1>" + name + "</h1>", Preview(client, page.Item2));
            }
        }

        [Fact]
        public void TheDataSheetLinkedOnAProductsPageIsDownloaded()
        {
            using (var client = Client())
            {
                string link = Regex.Match(Preview(client, 2705), "<p class=\"document\"><a href='/([^']+)'>").Groups[1].Value;
                Assert.StartsWith("%PDF", Html(client.GetAsync(link).Result));
            }
        }
    }
}
