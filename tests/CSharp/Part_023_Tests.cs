/*
 * Drives the product administration pages over HTTP as a logged-in administrator and checks each
 * effect twice: in the HTML that comes back and in the database rows behind it. Most tests post a
 * form, expect a 302 whose Location carries the saved row's id and a msg flag, follow it with
 * Follow and read the message label with Text. Ids created by a save are looked up afterwards
 * through ScalarP by their unique names, so the expected redirect URL can be built from them. Rows
 * a test adds get names ending in 023, which keeps them apart from the seed rows the other
 * assertions count on. The image test builds its PNGs in memory and compares the files the upload
 * wrote into the run folder.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>023 product admin: the CU back end's screens under /ContentUpdate/tool/Product/, driven as the
    /// administrator (admin / admin, 013's login). ProductSettings.aspx edits the master data on its tabs (0 download
    /// types, 2 the category tree, 4 specification values); ProductDetails.aspx edits a product's basic data
    /// (pd_BasicTechData) and, on its sub tabs, texts (0), specifications (1), articles (3) and categories (7);
    /// product_imageupload.aspx uploads images. Seed (db/seed.sql, 034): download types 1 Datenblatt, 2 Handbuch;
    /// categories 1 Produkttypen (3 Pumpen, 4 Ventile), 2 Marken (5 Renmenex); products 1 P-100 Kreiselpumpe,
    /// 2 V-200 Kugelventil (specifications DN 25, Messing), 3 Z-10 Dichtungssatz (German, language 0).</summary>
    public class Part_023_Tests
    {
        /// <summary>
        /// The paths carry no leading slash, so each request resolves against the client's base
        /// address. Follow trims the slash off redirect locations for the same reason.
        /// </summary>
        const string Settings = "ContentUpdate/tool/Product/ProductSettings.aspx";
        const string Details = "ContentUpdate/tool/Product/ProductDetails.aspx";

        /// <summary>
        /// Blocks on the async call with .Result. Any status other than 200 fails the test before
        /// the body is read, so this fits only pages that render directly and never answers a
        /// redirect.
        /// </summary>
        static string Get(HttpClient client, string url)
        {
            var page = client.GetAsync(url).Result;
            Assert.Equal(HttpStatusCode.OK, page.StatusCode);
            return page.Content.ReadAsStringAsync().Result;
        }

        /// <summary>The page a redirect of the back end leads to.</summary>
        static string Follow(HttpClient client, HttpResponseMessage redirect)
        {
            // A back-end save answers 302 rather than rendering. Anything else here means the post
            // was refused or the page failed.
            Assert.Equal(HttpStatusCode.Redirect, redirect.StatusCode);
            // Location is an absolute path such as
            // /ContentUpdate/tool/Product/ProductSettings.aspx?tab=0&detaid=7&msg=ok. Once the
            // slash is trimmed it resolves under the base address, and a path in that address is
            // kept rather than replaced.
            return Get(client, redirect.Headers.Location.OriginalString.TrimStart('/'));
        }

        /// <summary>
        /// Takes the element whose id attribute equals id and returns its text up to the next tag,
        /// HTML-decoded. For example, &lt;span id="ctl01_lblMessage"&gt;Eintrag 7 wurde
        /// gespeichert&lt;/span&gt; gives "Eintrag 7 wurde gespeichert". With no such element the
        /// empty group value "" comes back, so a missing label fails as a mismatch. The id goes
        /// into the pattern unescaped, and the ids used here hold only letters, digits and
        /// underscores.
        /// </summary>
        static string Text(string html, string id)
        {
            return WebUtility.HtmlDecode(Regex.Match(html, "id=\"" + id + "\"[^>]*>([^<]*)<").Groups[1].Value);
        }

        /// <summary>
        /// Reads the id of a download type by its language-0 name. The callers pick names no seed
        /// type has, so exactly one row matches.
        /// </summary>
        static long TypeId(string name)
        {
            return Convert.ToInt64(ScalarP("SELECT fk_PROD_code_Download_Type_id FROM PROD_code_Download_Type_Name WHERE fk_language_id = 0 AND downloadTypeName = @p0", name));
        }

        [Fact]
        public void DownloadTypesListSavesANewTypeAndRefusesANameThatIsTaken()
        {
            using (var client = Admin())
            {
                // The list shows the two seeded types before anything is added.
                string list = Get(client, Settings + "?tab=0");
                Assert.Contains("<td>Datenblatt</td><td>Aktiv</td>", list);
                Assert.Contains("<td>Handbuch</td>", list);

                // The name and caption of btnSave are what mark that button as clicked in the
                // posted form.
                var saved = PostBack(client, Settings + "?tab=0", "ctl01$txtTypeName", "Prospekt 023", "ctl01$ddlStatus", "True", "ctl01$btnSave", "Speichern");
                long id = TypeId("Prospekt 023");
                // The redirect carries the new id as detaid, so it is checked only after the
                // database lookup has supplied that id.
                Assert.Equal("/ContentUpdate/tool/Product/ProductSettings.aspx?tab=0&detaid=" + id + "&msg=ok", saved.Headers.Location.OriginalString);
                string page = Follow(client, saved);
                Assert.Equal("Eintrag " + id + " wurde gespeichert", Text(page, "ctl01_lblMessage"));
                Assert.Contains("<td>" + id + "</td><td>Prospekt 023</td><td>Aktiv</td>", page);

                // Handbuch is a seeded name, so this save must be turned away with msg=exist.
                var taken = PostBack(client, Settings + "?tab=0", "ctl01$txtTypeName", "Handbuch", "ctl01$ddlStatus", "True", "ctl01$btnSave", "Speichern");
                Assert.Contains("msg=exist", taken.Headers.Location.OriginalString);
                Assert.Equal("Ein Eintrag mit diesem Namen existiert bereits", Text(Follow(client, taken), "ctl01_lblMessage"));
                // A count of one shows the refused save wrote no second row with that name.
                Assert.Equal(1L, Convert.ToInt64(ScalarP("SELECT COUNT(*) FROM PROD_code_Download_Type_Name WHERE downloadTypeName = 'Handbuch'")));
            }
        }

        [Fact]
        public void EditingADownloadTypeFromTheListChangesItsNameAndStatus()
        {
            using (var client = Admin())
            {
                // Creates the row that the rest of the test selects and edits. The redirect of
                // this save is not checked.
                PostBack(client, Settings, "ctl01$txtTypeName", "Zeichnung 023", "ctl01$ddlStatus", "True", "ctl01$btnSave", "Speichern");
                long id = TypeId("Zeichnung 023");

                string list = Get(client, Settings);
                // Captures the cells of the one table row whose cell reads exactly the new id. The
                // tempered (?!</tr>) token stops the match from running across rows, and the
                // capture ends before the id cell, where the row's edit link sits.
                string row = Regex.Match(list, "<tr>\\s*<td>((?:(?!</tr>).)*?)<td>" + id + "</td>", RegexOptions.Singleline).Groups[1].Value;
                // The link's href calls __doPostBack with its control name in &#39;-encoded
                // quotes. The capture runs up to the first &, and decoding yields the name to post
                // as __EVENTTARGET.
                string edit = WebUtility.HtmlDecode(Regex.Match(row, "__doPostBack\\(&#39;([^&]*lnkEdit)&#39;").Groups[1].Value);
                // Posting back every field of the list page with only __EVENTTARGET set sends what
                // the edit link's script would send.
                var f = Fields(list); f["__EVENTTARGET"] = edit;
                var chosen = client.PostAsync(Settings, new FormUrlEncodedContent(f)).Result;
                Assert.Equal("/ContentUpdate/tool/Product/ProductSettings.aspx?detaid=" + id, chosen.Headers.Location.OriginalString);
                string form = Follow(client, chosen);
                Assert.Contains("value=\"Zeichnung 023\"", form);
                // The hidden field holds the id of the type the form now edits.
                Assert.Equal(id.ToString(), Fields(form)["ctl01$hfDownloadTypeID"]);

                var saved = PostBack(client, Settings + "?detaid=" + id, "ctl01$txtTypeName", "Zeichnungen 023", "ctl01$ddlStatus", "False", "ctl01$btnSave", "Speichern");
                Assert.Contains("msg=ok", saved.Headers.Location.OriginalString);
                // The new name still maps to the same id, so the save updated the row instead of
                // inserting one.
                Assert.Equal(id, TypeId("Zeichnungen 023"));
                // A status of False is stored as an inactive type.
                Assert.False(Convert.ToBoolean(ScalarP("SELECT active FROM PROD_code_Download_Type WHERE PROD_code_Download_Type_id = @p0", id)));
            }
        }

        [Fact]
        public void ProductDetailsSavesANewProductWithItsDescription()
        {
            using (var client = Admin())
            {
                // The checkboxes are posted as "on", the value a browser sends for a checked box.
                // The description field wDesc sits outside the ctrlBasic naming container.
                var saved = PostBack(client, Details, "ctrlBasic$txtProductNr", "N-023", "ctrlBasic$txtProductName", "Filter 023",
                    "ctrlBasic$cbActive", "on", "ctrlBasic$cbProduct", "on", "wDesc", "<p>Feinfilter</p>", "ctrlBasic$btnSave", "Speichern");
                // On this page a save renders the page again with status 200 instead of
                // redirecting as the settings tabs do.
                Assert.Equal(HttpStatusCode.OK, saved.StatusCode);
                long id = Convert.ToInt64(ScalarP("SELECT PROD_base_Product_id FROM PROD_base_Product WHERE product_nr = 'N-023'"));
                Assert.Equal("Eintrag " + id + " wurde gespeichert", Text(saved.Content.ReadAsStringAsync().Result, "ctrlBasic_lbMessage"));
                // Joining the name, description and active flag with '|' checks all three columns
                // in one query. The active checkbox is stored as 1.
                Assert.Equal("Filter 023|<p>Feinfilter</p>|1", ScalarP("SELECT n.product_name || '|' || n.description || '|' || p.active FROM PROD_base_Product p " +
                    "JOIN PROD_base_Product_Name n ON n.fk_PROD_base_Product_id = p.PROD_base_Product_id AND n.fk_language_id = 0 WHERE p.PROD_base_Product_id = @p0", id));

                // reopened, the form holds the product and its description editor the saved text
                string page = Get(client, Details + "?prodid=" + id);
                Assert.Contains("value=\"Filter 023\"", page);
                Assert.Contains("src=\"../product_wysiwyg10.aspx?w=380&h=160&Lang=0&wname=wDesc", page);
                // The editor page is fetched with just the query of the src above and no product
                // id, yet its textarea holds the saved description, HTML-encoded.
                Assert.Contains("&lt;p&gt;Feinfilter&lt;/p&gt;</textarea>", Get(client, "ContentUpdate/tool/product_wysiwyg10.aspx?w=380&h=160&Lang=0&wname=wDesc"));
            }
        }

        [Fact]
        public void ProductSearchOpensASingleHitListsSeveralAndReportsNone()
        {
            using (var client = Admin())
            {
                // An image button posts its click as name.x and name.y coordinates instead of a
                // name=value pair, so both are sent.
                var one = PostBack(client, Details, "ctrlBasic$txtProductNr", "V-200", "ctrlBasic$btnSearchProductNr.x", "1", "ctrlBasic$btnSearchProductNr.y", "1");
                // A search that matches exactly one product opens it on sub tab 0.
                Assert.Equal("/ContentUpdate/tool/Product/ProductDetails.aspx?prodid=2&subtab=0", one.Headers.Location.OriginalString);

                // "el" occurs in Kreiselpumpe and Kugelventil but not in Dichtungssatz. The result
                // is a two-row list rendered in place, not a redirect.
                var several = PostBack(client, Details, "ctrlBasic$txtProductName", "el", "ctrlBasic$btnSearchProductName.x", "1", "ctrlBasic$btnSearchProductName.y", "1");
                Assert.Equal(HttpStatusCode.OK, several.StatusCode);
                string list = several.Content.ReadAsStringAsync().Result;
                Assert.Contains("<td>P-100</td><td>Kreiselpumpe</td><td>Kreiselpumpe aus Edelstahl</td>", list);
                Assert.Contains("<td>V-200</td><td>Kugelventil</td><td>Kugelventil DN 25</td>", list);
                Assert.Contains("ctrlBasic_ltSearchResult\">2 Eintr", list);

                // A search with no match redirects with msg=searchempty, and the landing page
                // shows the message.
                var none = PostBack(client, Details, "ctrlBasic$txtProductName", "Nichts 023", "ctrlBasic$btnSearchProductName.x", "1", "ctrlBasic$btnSearchProductName.y", "1");
                Assert.Contains("msg=searchempty", none.Headers.Location.OriginalString);
                Assert.Equal("Kein Eintrag gefunden", Text(Follow(client, none), "ctrlBasic_lbMessage"));
            }
        }

        [Fact]
        public void DeletingAProductAfterConfirmingHidesIt()
        {
            using (var client = Admin())
            {
                // Creates a throwaway product. Only its number is needed to find its id.
                PostBack(client, Details, "ctrlBasic$txtProductNr", "D-023", "ctrlBasic$txtProductName", "Weg 023", "ctrlBasic$btnSave", "Speichern");
                long id = Convert.ToInt64(ScalarP("SELECT PROD_base_Product_id FROM PROD_base_Product WHERE product_nr = 'D-023'"));
                string url = Details + "?prodid=" + id;

                // The first click on Delete only renders a confirmation. The hide flag still being
                // 0 shows that nothing is removed before the confirmation.
                var asked = PostBack(client, url, "ctrlBasic$btnDelete", "Löschen");
                string confirm = asked.Content.ReadAsStringAsync().Result;
                Assert.Contains("ctrlBasic$btnComfirmDelete_Delete", confirm);
                Assert.Equal(0L, Convert.ToInt64(ScalarP("SELECT hide FROM PROD_base_Product WHERE PROD_base_Product_id = @p0", id)));

                // deleted, the page starts an empty form on the same sub tab
                var f = Fields(confirm); f["ctrlBasic$btnComfirmDelete_Delete"] = "Löschen";
                var done = client.PostAsync(url, new FormUrlEncodedContent(f)).Result;
                Assert.Equal("/ContentUpdate/tool/Product/ProductDetails.aspx?subtab=0", done.Headers.Location.OriginalString);
                // Deleting sets hide to 1 on the row, which stays in the table.
                Assert.Equal(1L, Convert.ToInt64(ScalarP("SELECT hide FROM PROD_base_Product WHERE PROD_base_Product_id = @p0", id)));
                // Opening the product's URL again no longer fills the form with its number.
                Assert.DoesNotContain("value=\"D-023\"", Get(client, url));
            }
        }
        [Fact]
        public void CategoryTreeAddsAChildUnderTheChosenCategory()
        {
            using (var client = Admin())
            {
                string url = Settings + "?tab=2";
                var f = Fields(Get(client, url));
                // The argument sel|0_0 selects the node at tree path 0_0, the first child of the
                // first root. In the seed that is Pumpen under Produkttypen, id 3, which the
                // redirect below carries.
                f["__EVENTTARGET"] = "ctl01$trvCategories"; f["__EVENTARGUMENT"] = "sel|0_0";
                var chosen = client.PostAsync(url, new FormUrlEncodedContent(f)).Result;
                Assert.Equal("/ContentUpdate/tool/Product/ProductSettings.aspx?tab=2&detaid=3", chosen.Headers.Location.OriginalString);
                string pumps = Follow(client, chosen);
                Assert.Equal("3", Fields(pumps)["ctl01$hfCurrentCatID"]);
                Assert.Equal("Pumpen", Fields(pumps)["ctl01$txtName"]);

                url = Settings + "?tab=2&detaid=3";
                // The button's posted name is what triggers it; the page answers with an empty
                // child form in place of a redirect.
                f = Fields(pumps); f["ctl01$btnAddChild"] = "x";
                var child = Fields(client.PostAsync(url, new FormUrlEncodedContent(f)).Result.Content.ReadAsStringAsync().Result);
                Assert.Equal("Pumpen", child["ctl01$txtParentCategory"]);
                // An empty current id makes the next save create a category, under the parent
                // named in txtParentCategory.
                Assert.Equal("", child["ctl01$hfCurrentCatID"]);
                child["ctl01$txtName"] = "Tauchpumpen 023"; child["ctl01$cbProductSwitch"] = "on"; child["ctl01$ddlStatus"] = "True";
                child["ctl01$txtPosition"] = "1"; child["ctl01$btnSave"] = "Speichern";
                var saved = client.PostAsync(url, new FormUrlEncodedContent(child)).Result;
                long id = Convert.ToInt64(ScalarP("SELECT fk_PROD_base_Category_id FROM PROD_base_Category_Name WHERE categoryName = 'Tauchpumpen 023'"));
                Assert.Equal("/ContentUpdate/tool/Product/ProductSettings.aspx?tab=2&detaid=" + id + "&msg=ok", saved.Headers.Location.OriginalString);
                // The new category's relation row points to Pumpen (3) as its parent.
                Assert.Equal(3L, Convert.ToInt64(ScalarP("SELECT fk_PROD_base_Category_id_parent FROM PROD_base_Category_Relation WHERE fk_PROD_base_Category_id_child = @p0", id)));
                Assert.Contains(">Tauchpumpen 023</a>", Follow(client, saved));
            }
        }

        [Fact]
        public void ANewSpecificationValueIsListedAndOfferedForItsType()
        {
            using (var client = Admin())
            {
                // Type 2 is listed as Material, as the row checked below shows.
                var saved = PostBack(client, Settings + "?tab=4", "ctl01$ddlType", "2", "ctl01$txtSpecificationName", "Titan 023",
                    "ctl01$ddlStatus", "True", "ctl01$btnSave", "Speichern");
                Assert.Contains("msg=ok", saved.Headers.Location.OriginalString);
                // Matches treats the string as a pattern, which works here because the expected
                // text holds no pattern characters.
                Assert.Matches("<td>Material</td><td>Titan 023</td><td>Aktiv</td>", Follow(client, saved));

                // the product's specification tab offers it once the type Material is chosen
                string tab = Get(client, Details + "?prodid=2&subtab=1");
                // Setting the hidden type id and its text and clicking btnChangeType loads the
                // values offered for that type.
                var f = Fields(tab); f["ctl01$hfTypeID"] = "2"; f["ctl01$txtType"] = "Material"; f["ctl01$btnChangeType"] = "x";
                string offered = client.PostAsync(Details + "?prodid=2&subtab=1", new FormUrlEncodedContent(f)).Result.Content.ReadAsStringAsync().Result;
                // The pattern needs Titan 023 as the last entry of the specs array, after
                // Edelstahl. Without Singleline the dot stops at line breaks, so the whole array
                // must sit on one line.
                Assert.Matches("specs = \\[ ?\\{ name: \"Edelstahl\".*\\{ name: \"Titan 023\", id: \"\\d+\" \\}\\];", offered);
            }
        }

        [Fact]
        public void AProductsSpecificationIsChosenFromItsListAndChanged()
        {
            using (var client = Admin())
            {
                string url = Details + "?prodid=2&subtab=1";
                string list = Get(client, url);
                Assert.Contains("<td>Anschluss</td><td>DN 25</td>", list);
                Assert.Contains("<td>Material</td><td>Messing</td>", list);

                // Select$1 selects the grid's second row, counted from zero. That row is
                // Material/Messing, whose specification value id is 3.
                var f = Fields(list); f["__EVENTTARGET"] = "ctl01$gvSpecification"; f["__EVENTARGUMENT"] = "Select$1";
                var chosen = client.PostAsync(url, new FormUrlEncodedContent(f)).Result;
                long id = Convert.ToInt64(ScalarP("SELECT PROD_base_Product_Specification_id FROM PROD_base_Product_Specification WHERE fk_PROD_base_Product_id = 2 AND fk_PROD_code_Specification_id = 3"));
                // The redirect's detaid is the id of the product-to-specification row, not the
                // value's id.
                Assert.Equal("/ContentUpdate/tool/Product/ProductDetails.aspx?prodid=2&subtab=1&detaid=" + id, chosen.Headers.Location.OriginalString);
                string detail = Follow(client, chosen);
                Assert.Equal("Messing", Fields(detail)["ctl01$txtSpecification"]);

                // The sub tab is saved through ctrlBasic's save button. A hidden id of 2 points
                // the row at the value Edelstahl.
                var saved = PostBack(client, url + "&detaid=" + id, "ctl01$hfSpecificationID", "2", "ctl01$txtSpecification", "Edelstahl", "ctrlBasic$btnSave", "Speichern");
                Assert.Contains("msg=ok", saved.Headers.Location.OriginalString);
                // The same row now references value 2, so it was changed in place.
                Assert.Equal(2L, Convert.ToInt64(ScalarP("SELECT fk_PROD_code_Specification_id FROM PROD_base_Product_Specification WHERE PROD_base_Product_Specification_id = @p0", id)));
            }
        }
        [Fact]
        public void AnUploadedImageIsStoredWithItsThreeSizes()
        {
            byte[] png;
            // A blank 800x600 bitmap encoded as PNG gives the upload known bytes and a 4:3 size.
            using (var bmp = new Bitmap(800, 600))
            using (var ms = new MemoryStream())
            {
                bmp.Save(ms, ImageFormat.Png);
                png = ms.ToArray();
            }
            using (var client = Admin())
            {
                // The page is fetched first so the upload can carry every field it renders.
                string url = "ContentUpdate/tool/Product/product_imageupload.aspx?fi=&lang=0";
                // the part names quoted, as a browser sends them (Mono's form parser takes no others)
                var form = new MultipartFormDataContent();
                foreach (var f in Fields(Get(client, url))) form.Add(new StringContent(f.Value), "\"" + f.Key + "\"");
                form.Add(new StringContent("Hochladen"), "\"btnUpload\"");
                form.Add(new ByteArrayContent(png), "\"fuImageUpload\"", "\"ansicht023.png\"");
                string page = client.PostAsync(url, form).Result.Content.ReadAsStringAsync().Result;
                // Thumbnail names append the size to the base name: ansicht023 plus 120x90 plus
                // .png.
                Assert.Contains("src=\"../../files/product/images/productmnt/ansicht023120x90.png\"", page);

                // the original and the sizes of the settings PROD_Image_Size_* ("width x height")
                string images = Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "ContentUpdate", "files", "product", "images");
                // The original is stored byte for byte as uploaded.
                Assert.Equal(png, File.ReadAllBytes(Path.Combine(images, "origin", "ansicht023.png")));
                // Each entry is "file:WxH", split on ':'. The 800x600 original scales to 120x90,
                // 320x240 and 640x480, all at the same 4:3 ratio. Disposing each image releases
                // the file that Image.FromFile keeps open.
                foreach (var size in new[] { "productmnt/ansicht023120x90.png:120x90", "size1/ansicht023320x240.png:320x240", "size2/ansicht023640x480.png:640x480" })
                    using (var stored = Image.FromFile(Path.Combine(images, size.Split(':')[0])))
                        Assert.Equal(size.Split(':')[1], stored.Width + "x" + stored.Height);

                // the same name again asks first; the overwrite button (a postback without the file) stores the new one
                byte[] png2;
                // A different size, 400x300, gives the second upload bytes distinct from the
                // first.
                using (var bmp = new Bitmap(400, 300))
                using (var ms = new MemoryStream())
                {
                    bmp.Save(ms, ImageFormat.Png);
                    png2 = ms.ToArray();
                }
                var again = new MultipartFormDataContent();
                foreach (var f in Fields(Get(client, url))) again.Add(new StringContent(f.Value), "\"" + f.Key + "\"");
                again.Add(new StringContent("Hochladen"), "\"btnUpload\"");
                again.Add(new ByteArrayContent(png2), "\"fuImageUpload\"", "\"ansicht023.png\"");
                // Uploading under a name already stored answers a prompt page, whose fields are
                // reused for the next post.
                var prompt = Fields(client.PostAsync(url, again).Result.Content.ReadAsStringAsync().Result);
                prompt["btnOverwrite"] = "Überschreiben";
                // This post is URL-encoded and carries no file. The stored original still becomes
                // png2, so the server holds the second upload between the two requests.
                page = client.PostAsync(url, new FormUrlEncodedContent(prompt)).Result.Content.ReadAsStringAsync().Result;
                Assert.Equal(png2, File.ReadAllBytes(Path.Combine(images, "origin", "ansicht023.png")));
                Assert.Contains("src=\"../../files/product/images/productmnt/ansicht023120x90.png\"", page);
            }
        }
        [Fact]
        public void AProductsCategoriesAreTheCheckedOnes()
        {
            using (var client = Admin())
            {
                string url = Details + "?prodid=2&subtab=7";
                // Kugelventil: Ventile (tree path 0_1) and Renmenex (1_0) checked; Pumpen (0_0) is added, Renmenex dropped
                var f = Fields(Get(client, url));
                // A checked tree node posts its checkbox as "on", and an unchecked one posts
                // nothing. The test edits the field set the same way a browser would.
                Assert.Equal("on", f["ctl01_trvCategories_cs_0_1"]);
                Assert.Equal("on", f["ctl01_trvCategories_cs_1_0"]);
                Assert.False(f.ContainsKey("ctl01_trvCategories_cs_0_0"));
                // Adding 0_0 checks Pumpen, and removing 1_0 unchecks the second root's first
                // child.
                f["ctl01_trvCategories_cs_0_0"] = "on"; f.Remove("ctl01_trvCategories_cs_1_0"); f["ctrlBasic$btnSave"] = "Speichern";
                string saved = client.PostAsync(url, new FormUrlEncodedContent(f)).Result.Content.ReadAsStringAsync().Result;
                Assert.Equal("Eintrag 2 wurde gespeichert", Text(saved, "ctrlBasic_lbMessage"));
                // The subquery sorts the ids so the expected string is "3,4". Only rows with hide
                // = 0 count, so the dropped category 5 passes whether its row is removed or
                // hidden.
                Assert.Equal("3,4", ScalarP("SELECT GROUP_CONCAT(fk_PROD_base_Category_id) FROM (SELECT fk_PROD_base_Category_id FROM PROD_base_Product_Category " +
                    "WHERE fk_PROD_base_Product_id = 2 AND product_accessories_switch = 1 AND hide = 0 ORDER BY fk_PROD_base_Category_id)"));
            }
        }
        [Fact]
        public void ANewArticleIsSavedWithItsDescriptionAndListed()
        {
            using (var client = Admin())
            {
                string url = Details + "?prodid=1&subtab=3";
                // The seeded article of product 1 is listed on sub tab 3.
                Assert.Contains("<td>P-100-230</td><td>Kreiselpumpe 230 V</td>", Get(client, url));
                var opened = PostBack(client, url, "ctl01$btnNewEntry", "Neuer Eintrag");
                // A detaid of -1 opens the form for a new article.
                Assert.Equal("/ContentUpdate/tool/Product/ProductDetails.aspx?prodid=1&subtab=3&detaid=-1", opened.Headers.Location.OriginalString);

                // The save is posted to the -1 URL, and its redirect swaps in the new article's
                // id.
                var saved = PostBack(client, url + "&detaid=-1", "ctl01$txtArticleNr", "P-100-023", "ctl01$txtArticleName", "Kreiselpumpe 023",
                    "ctl01$txtPosition", "2", "wArticleDesc", "<p>Sonderspannung</p>", "ctrlBasic$btnSave", "Speichern");
                long id = Convert.ToInt64(ScalarP("SELECT PROD_base_Article_id FROM PROD_base_Article WHERE article_nr = 'P-100-023'"));
                Assert.Equal("/ContentUpdate/tool/Product/ProductDetails.aspx?prodid=1&subtab=3&detaid=" + id + "&msg=ok", saved.Headers.Location.OriginalString);
                // The name and description are stored for language 0.
                Assert.Equal("Kreiselpumpe 023|<p>Sonderspannung</p>", ScalarP("SELECT article_name || '|' || description FROM PROD_base_Article_Name WHERE fk_PROD_base_Article_id = @p0 AND fk_language_id = 0", id));
                Assert.Contains("<td>P-100-023</td><td>Kreiselpumpe 023</td>", Follow(client, saved));
            }
        }
    }
}
