/*
 * Drives the product admin pages over HTTP, posting their forms as a browser would, then checks
 * the outcome both in the database through SQL lookups and in the rendered HTML. The download test
 * saves a new download on product 2's tab, follows it to its link row, the tab's list and the
 * public product page, then shows that a download posted without a file leaves no row. The
 * category test adds two children under category 4 and checks that they are renumbered while the
 * siblings under parent 1 keep their positions.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>023's product tab "Download" (ProductDetails.aspx?subtab=5, controls/pd_Download.ascx) and the
    /// renumbering of 034's positions, driven as the administrator; the new download shows on the product's page of the
    /// public site (templates/products.aspx, page 2707 of product 2 V-200 Kugelventil; 027).</summary>
    public class Part_023_Download_Tests
    {
        const string Details = "ContentUpdate/tool/Product/ProductDetails.aspx";
        const string Settings = "ContentUpdate/tool/Product/ProductSettings.aspx";

        /// <summary>the posted name of the tab's control with that id</summary>
        static string Name(string html, string id)
        {
            // Group 1 captures the whole posted name, such as "ctl00$ctrlBasic$txtName" for id
            // "txtName"; when no control matches, the result is an empty string.
            return Regex.Match(html, "name=\"([^\"]*\\$" + id + ")\"").Groups[1].Value;
        }

        [Fact]
        public void ADownloadMadeOnTheTabBelongsToTheProductAndShowsOnItsPage()
        {
            using (var client = Admin())
            {
                // detaid=-1 opens the tab for a new download, and the SQL lookups below find the
                // row only by this name.
                string url = Details + "?prodid=2&subtab=5&detaid=-1", name = Unique("Montageanleitung ");
                string form = Html(client.GetAsync(url).Result);
                // The field names are taken from the form fetched just above, so they match the
                // control tree the page will post back to.
                var saved = PostBack(client, url, Name(form, "ddlDownloadType"), "2", Name(form, "txtName"), name,
                    Name(form, "txtFile"), "/files/product/v-200.pdf", "ctrlBasic$btnSave", "Speichern");
                Assert.Equal(HttpStatusCode.Redirect, saved.StatusCode);
                // Expects the file path, the icon "pdf", download type 2 and the name of the
                // linked object, joined with '|' by SQLite's || operator.
                Assert.Equal("/files/product/v-200.pdf|pdf|2|product_management_download_link", ScalarP("SELECT d.file || '|' || d.icon || '|' || " +
                    "d.fk_PROD_code_Download_Type_id || '|' || o.objname FROM PROD_base_Download d JOIN PROD_base_Download_Name n ON " +
                    "n.fk_PROD_base_Download_id = d.PROD_base_Download_id JOIN OBJ o ON o.obj_id = d.link_obj_id WHERE n.Name = @p0", name));
                long link = Convert.ToInt64(ScalarP("SELECT pd.PROD_base_Product_Download_id FROM PROD_base_Product_Download pd JOIN PROD_base_Download_Name n " +
                    "ON n.fk_PROD_base_Download_id = pd.fk_PROD_base_download_id WHERE pd.fk_PROD_base_Product_id = 2 AND n.Name = @p0", name));
                // The redirect carries the id of the new product-to-download row, which ties the
                // save to product 2.
                Assert.EndsWith("detaid=" + link + "&msg=ok", saved.Headers.Location.OriginalString);
                // Download type 2 is listed on the tab as "Handbuch".
                Assert.Contains("<td>" + name + "</td><td>Handbuch</td>", Html(client.GetAsync(Details + "?prodid=2&subtab=5").Result));
                Assert.Contains("v-200.pdf'>" + name + "</a>", Html(Client().GetAsync("templates/products.aspx?page_id=2707").Result));

                // a new download without its file is not saved
                PostBack(client, url, Name(form, "txtName"), "Ohne Datei 023", "ctrlBasic$btnSave", "Speichern");
                Assert.Equal(0L, Convert.ToInt64(ScalarP("SELECT COUNT(*) FROM PROD_base_Download_Name WHERE Name = 'Ohne Datei 023'")));
            }
        }

        [Fact]
        public void CategoriesSavedUnderAParentAreNumberedInOrderAndTheOthersKeepTheirPlaces()
        {
            using (var client = Admin())
            {
                // two sub categories of Ventile (4): the first at position 5 (it becomes 1), the second at 0, before it
                foreach (var child in new[] { "Absperrventile 023|5", "Rueckschlagventile 023|0" })
                {
                    string url = Settings + "?tab=2&detaid=4";
                    // The add-child button must be posted first; its response is the blank child
                    // form that the save below fills in.
                    var f = Fields(Html(client.GetAsync(url).Result)); f["ctl01$btnAddChild"] = "x";
                    var form = Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
                    form["ctl01$txtName"] = child.Split('|')[0]; form["ctl01$cbProductSwitch"] = "on"; form["ctl01$ddlStatus"] = "True";
                    form["ctl01$txtPosition"] = child.Split('|')[1]; form["ctl01$btnSave"] = "Speichern";
                    Assert.Equal(HttpStatusCode.Redirect, client.PostAsync(url, new FormUrlEncodedContent(form)).Result.StatusCode);
                }
                // Absperrventile is saved at position 5 as the only child and becomes 1;
                // Rueckschlagventile is saved at 0, goes before it and becomes 1, which pushes
                // Absperrventile to 2.
                Assert.Equal("Rueckschlagventile 023 1,Absperrventile 023 2", ScalarP("SELECT group_concat(x) FROM (SELECT n.categoryName || ' ' || r.position AS x " +
                    "FROM PROD_base_Category_Relation r JOIN PROD_base_Category_Name n ON n.fk_PROD_base_Category_id = r.fk_PROD_base_Category_id_child " +
                    "AND n.fk_language_id = 0 WHERE r.fk_PROD_base_Category_id_parent = 4 ORDER BY r.position)"));
                // Categories 3 and 4 under parent 1 still hold positions 1 and 2, so the
                // renumbering stays within parent 4.
                Assert.Equal("1,2", ScalarP("SELECT group_concat(position) FROM (SELECT position FROM PROD_base_Category_Relation " +
                    "WHERE fk_PROD_base_Category_id_parent = 1 AND fk_PROD_base_Category_id_child IN (3, 4) ORDER BY fk_PROD_base_Category_id_child)"));
            }
        }
    }
}
