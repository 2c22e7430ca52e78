/*
 * Drives the back end's address screens over HTTP as the administrator and checks both the HTML
 * returned and the rows the database holds afterwards. Each test opens its own client from Admin,
 * posts the page's buttons through the Site helpers and reads results back with Scalar. Several
 * tests write to contact 101 or to CU_SETTINGS, and the settings rows they add are removed in
 * finally blocks. Two helpers go beyond plain requests: CallsAreDefined checks that each function
 * a handler calls is declared in the page's scripts, and Typed runs the editor's postcode script
 * in Jint against stubbed browser objects.
 */
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact: the CU back end's address screens under /ContentUpdate/tool/address/, driven as the
    /// administrator (admin / admin, 013's login). Address.aspx hosts the address editor (AddressControl) with its
    /// search; ContactSearch.aspx finds contacts by the products they ordered. Seeded contact (db/seed.sql, 001):
    /// 101 Carla Kontaktova, Thun, carla.kontaktova@example.com; 036 seeds Ben with ben.beispiel@example.com.</summary>
    public class Part_001_Tests
    {
        /// <summary>
        /// Relative to the client's base address; tests append ?ContactID=101 to open the seeded
        /// contact, or ?ct=1 for the form of a new one.
        /// </summary>
        const string Editor = "ContentUpdate/tool/address/address.aspx";

        /// <summary>Each function that the page's handlers call (on... attributes, javascript: links) stands in its scripts
        /// or in a script file that it includes.</summary>
        internal static void CallsAreDefined(HttpClient client, string url, string page)
        {
            // Script text gathered from the whole page, inline bodies as they stand and external
            // files fetched, so a function counts as defined wherever the page takes it from.
            string scripts = "";
            foreach (Match m in Regex.Matches(page, "<script([^>]*)>(.*?)</script>", RegexOptions.Singleline))
            {
                // Only the src attribute is looked at; a tag without one contributes its inline
                // body instead.
                var src = Regex.Match(m.Groups[1].Value, "src=\"([^\"]+)\"");
                // Sources whose URL contains .axd are not fetched. The src is resolved against the
                // page's URL, itself resolved against the base address, so a relative path such as
                // ../js/cu.js lands beside the page's folder.
                if (!src.Success) scripts += m.Groups[2].Value;
                else if (!src.Value.Contains(".axd")) scripts += client.GetStringAsync(new System.Uri(new System.Uri(client.BaseAddress, url), src.Groups[1].Value)).Result;
            }
            // Handler text comes from an on... attribute (group 1) or a javascript: href (group
            // 2); the other group is empty, so joining both gives the handler, HTML-decoded. A
            // call is a name followed by ( and not preceded by a word character, dot or $, which
            // leaves out method calls like this.focus(). Framework and built-in names and
            // return/if are skipped; any other name must occur as the text "function name(" in the
            // gathered scripts, e.g. onchange="Lookup(this)" needs function Lookup( somewhere.
            foreach (Match handler in Regex.Matches(page, "\\son\\w+=\"([^\"]*)\"|href=\"javascript:([^\"]*)\""))
                foreach (Match call in Regex.Matches(WebUtility.HtmlDecode(handler.Groups[1].Value + handler.Groups[2].Value), "(?<![\\w.$])([A-Za-z_]\\w*)\\s*\\("))
                    if (!Regex.IsMatch(call.Groups[1].Value, "^(WebForm_\\w+|__doPostBack|Page_ClientValidate|return|if|alert|confirm|setTimeout|escape|encodeURIComponent)$"))
                        Assert.Contains("function " + call.Groups[1].Value + "(", scripts);
        }

        // the value typed into the editor's field: its onchange run (Jint) by the editor's script and ../js/cu.js, with the
        // answer of the request that it makes; what the other field holds then
        static string Typed(HttpClient client, string page, string field, string value, string other)
        {
            // Stubbed browser: window is the global object, and getElementById creates an element
            // with an empty value on first use and returns that same one later. The XMLHttpRequest
            // constructor records each request so the test can answer it by hand. The country
            // dropdown starts at '1', because a lazily created element would read ''.
            var engine = new Jint.Engine();
            engine.Execute("var window = this, requests = [], els = { AddressControl1_ddlCountryCode: { value: '1' } };" +
                "var document = { addEventListener: function () {}, getElementById: function (id) { return els[id] || (els[id] = { value: '', style: {} }); } };" +
                "function XMLHttpRequest() { requests.push(this); this.open = function (m, u) { this.url = u; }; this.send = function () {}; }");
            engine.Execute(client.GetStringAsync("ContentUpdate/tool/js/cu.js").Result);
            // Only inline blocks that mention PlzFieldID are run, after cu.js, which leaves the
            // page's other scripts out of the engine.
            foreach (Match m in Regex.Matches(page, "<script type=\"text/javascript\">(.*?)</script>", RegexOptions.Singleline))
                if (m.Value.Contains("PlzFieldID")) engine.Execute(m.Groups[1].Value);
            engine.Execute("document.getElementById('AddressControl1_" + field + "').value = '" + value + "';");
            // The field's onchange attribute, HTML-decoded, runs as it stands; it has to open at
            // least one request, since requests[0] is read next.
            engine.Execute(WebUtility.HtmlDecode(Regex.Match(page, "id=\"AddressControl1_" + field + "\" onchange=\"([^\"]*)\"").Groups[1].Value));
            // The request URL is relative to the address folder, so it is fetched from there with
            // the real client and its body handed to the script as answer.
            engine.SetValue("answer", client.GetStringAsync("ContentUpdate/tool/address/" + engine.Evaluate("requests[0].url")).Result);
            // Completes the first request by hand, with readyState 4, status 200 and the body,
            // then calls its callback, which fills the other field: 3600 typed as the postcode
            // gives Thun in the city field.
            engine.Execute("var r = requests[0]; r.readyState = 4; r.status = 200; r.responseText = answer; r.onreadystatechange();");
            return engine.Evaluate("els.AddressControl1_" + other + ".value").ToString();
        }

        [Fact]
        public void SearchByNameListsTheSeededContact()
        {
            using (var client = Admin())
            {
                // the editor's default status (active, 3)
                var found = PostBack(client, Editor, "AddressControl1$txbSurName", "Kontaktova", "AddressControl1$butSearch", "");
                Assert.Equal(HttpStatusCode.OK, found.StatusCode);
                // The grid runs from its id to the first following </table>, so the assertions
                // look only at the listed rows and not at the rest of the page.
                string list = Regex.Match(found.Content.ReadAsStringAsync().Result, "id=\"AddressControl1_PeopleGrid\".*?</table>", RegexOptions.Singleline).Value;
                Assert.Contains("address.aspx?ContactID=101", list);
                Assert.Contains("carla.kontaktova@example.com", list);
                // Ben's surname does not match, so the search must not list every contact.
                Assert.DoesNotContain("ben.beispiel", list);
            }
        }

        [Fact]
        public void EditorShowsTheContactAndSavesTheChange()
        {
            using (var client = Admin())
            {
                string page = client.GetAsync(Editor + "?ContactID=101").Result.Content.ReadAsStringAsync().Result;
                // The surname input has to be filled from contact 101's row on the first load.
                Assert.Matches("value=\"Kontaktova\" name=\"AddressControl1\\$txbSurName\"", page);
                CallsAreDefined(client, Editor, page);
                // no popup until its button opens it: Delete asks, Cancel closes the question
                foreach (string popup in new[] { "SearchPanel", "RelationPanel", "RemovePanel", "DeletePanel" })
                    Assert.DoesNotContain("AddressControl1_" + popup, page);
                // Each popup step posts the form of the page it came from: Delete from the loaded
                // editor, then Cancel from the question page, so the second post carries that
                // question's state.
                string asked = Html(client.PostAsync(Editor + "?ContactID=101", new FormUrlEncodedContent(Form(page, "AddressControl1$butDelete", ""))).Result);
                Assert.Contains("AddressControl1$DeleteDeleteButton", asked);
                string closed = Html(client.PostAsync(Editor + "?ContactID=101", new FormUrlEncodedContent(Form(asked, "AddressControl1$DeleteCancelButton", ""))).Result);
                Assert.DoesNotContain("AddressControl1_DeletePanel", closed);
                // Status still 3 after Cancel: closing the question neither deleted the contact
                // nor changed its status.
                Assert.Equal(3L, System.Convert.ToInt64(Scalar("SELECT fk_contactstatus_id FROM NL_CONTACT WHERE contact_id = 101")));
                // the relation search opens from its button and lists what it finds
                string relation = Html(client.PostAsync(Editor + "?ContactID=101", new FormUrlEncodedContent(Form(page, "AddressControl1$RelationButton", ""))).Result);
                Assert.Contains("Den Kontakt suchen, zu dem die Beziehung erstellt wird:", relation);
                Assert.Contains("<td>Simser</td>", Html(client.PostAsync(Editor + "?ContactID=101", new FormUrlEncodedContent(Form(relation,
                    "AddressControl1$RelationSurNameTextBox", "Simser", "AddressControl1$RelationSearchButton", ""))).Result));

                var saved = PostBack(client, Editor + "?ContactID=101", "AddressControl1$txbCity", "Spiez",
                    "AddressControl1$txbPostalCode", "3700", "AddressControl1$txbWeb", "www.example.com/carla", "AddressControl1$butSave", "");
                // A successful save answers with a redirect to the same contact instead of a page,
                // which sets it apart from the refused save further down that answers 200.
                Assert.Equal(HttpStatusCode.Redirect, saved.StatusCode);
                Assert.Equal("/ContentUpdate/tool/address/address.aspx?ContactID=101", saved.Headers.Location.OriginalString);
                Assert.Equal("Spiez", Scalar("SELECT city FROM NL_CONTACT WHERE contact_id = 101"));
                Assert.Equal("3700", Scalar("SELECT postalcode FROM NL_CONTACT WHERE contact_id = 101"));
                // the e-mail and web links beside their fields
                page = Html(client.GetAsync(Editor + "?ContactID=101").Result);
                Assert.Contains("<a href=\"mailto:carla.kontaktova@example.com\">", page);
                Assert.Contains("<a href=\"http://www.example.com/carla\" target=\"_window\">", page);

                // the date of birth as it was entered, saved twice more
                PostBack(client, Editor + "?ContactID=101", "AddressControl1$txbDateOfBirth", "12.03.1980", "AddressControl1$butSave", "");
                // Three saves in all; the later two post only the save button, and the date shown
                // afterwards must still be the text first entered.
                for (int i = 0; i < 2; i++) PostBack(client, Editor + "?ContactID=101", "AddressControl1$butSave", "");
                Assert.Matches("value=\"12.03.1980\" name=\"AddressControl1\\$txbDateOfBirth\"", client.GetAsync(Editor + "?ContactID=101").Result.Content.ReadAsStringAsync().Result);
            }
        }

        [Fact]
        public void CancelEmptiesTheEditorAndNewOpensItEmptyForAnActiveContact()
        {
            using (var client = Admin())
            {
                // Clearing empties the fields but keeps the editor: the surname input is still
                // rendered, only without the old value.
                string cancelled = Html(PostBack(client, Editor + "?ContactID=101", "AddressControl1$butClear", ""));
                Assert.Contains("name=\"AddressControl1$txbSurName\"", cancelled);
                Assert.DoesNotContain("Kontaktova", cancelled);

                var opened = PostBack(client, Editor + "?ContactID=101", "AddressControl1$butNew", "");
                // New redirects to ?ct=1, and the new contact's form is then posted to that
                // address.
                Assert.Equal("/ContentUpdate/tool/address/address.aspx?ct=1", opened.Headers.Location.OriginalString);
                // A unique email lets each run find its own new row by it.
                string email = Unique("neu") + "@example.com";
                var saved = PostBack(client, Editor + "?ct=1", "AddressControl1$txbSurName", "Neumann", "AddressControl1$txbEmail", email, "AddressControl1$butSave", "");
                Assert.Equal(HttpStatusCode.Redirect, saved.StatusCode);
                // No status was posted, so the row holds the editor's default, 3.
                Assert.Equal("3", System.Convert.ToString(Scalar("SELECT fk_contactstatus_id FROM NL_CONTACT WHERE email = @e", "@e", email)));

                // with AddressSaveChange 1 the saved message links to the new contact, and the form is empty again
                Scalar("INSERT INTO CU_SETTINGS (cu_key, cu_value) VALUES ('AddressSaveChange', '1')");
                try
                {
                    email = Unique("neu") + "@example.com";
                    string shown = Html(PostBack(client, Editor + "?ct=1", "AddressControl1$txbSurName", "Neufeld", "AddressControl1$txbEmail", email, "AddressControl1$butSave", ""));
                    object id = Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @e", "@e", email);
                    // The new id, read back by the unique email, has to appear in the Edit link,
                    // while the surname input must no longer hold Neufeld.
                    Assert.Matches("<a href=\"address.aspx\\?ContactID=" + id + "\"[^>]*>Edit</a>  Neufeld", shown);
                    Assert.DoesNotContain("value=\"Neufeld\"", shown);
                }
                finally { Scalar("DELETE FROM CU_SETTINGS WHERE cu_key = 'AddressSaveChange'"); }
            }
        }

        [Fact]
        public void SavingAnEmailThatAnotherContactHasIsRefused()
        {
            using (var client = Admin())
            {
                var refused = PostBack(client, Editor + "?ContactID=101", "AddressControl1$txbEmail", "ben.beispiel@example.com",
                    "AddressControl1$butSave", "");
                // A refused save stays on the page with 200 instead of redirecting.
                Assert.Equal(HttpStatusCode.OK, refused.StatusCode);
                string page = refused.Content.ReadAsStringAsync().Result;
                Assert.Contains("Diese E-Mail-Adresse ist bereits vergeben.", page);
                // the contacts of that address are bound to the search's list, but its popup stays closed
                Assert.DoesNotContain("AddressControl1_PeopleGrid", page);
                // The stored email is still Carla's own.
                Assert.Equal("carla.kontaktova@example.com", Scalar("SELECT email FROM NL_CONTACT WHERE contact_id = 101"));
            }
        }

        [Fact]
        public void PostcodeLookupOffersTheMatchingCitiesOrNone()
        {
            using (var client = Admin())
            {
                // The postcode is a prefix (36 finds 3600), the city lookup also takes a prefix
                // and a country id, and a prefix without matches answers NOENTRIES; Trim drops
                // surrounding whitespace.
                Assert.Equal("[3600 - Thun]", client.GetStringAsync("ContentUpdate/tool/address/PLZLookup.aspx?plz=36").Result.Trim());
                Assert.Equal("[3700 - Spiez]", client.GetStringAsync("ContentUpdate/tool/address/PLZLookup.aspx?city=Sp&CountryId=1").Result.Trim());
                Assert.Equal("NOENTRIES", client.GetStringAsync("ContentUpdate/tool/address/PLZLookup.aspx?plz=99").Result.Trim());
                // typed into the editor, a postcode fills its city and a city its postcode
                string page = Html(client.GetAsync(Editor + "?ContactID=101").Result);
                // One round trip each way through the editor's script, both answered by
                // PLZLookup.aspx.
                Assert.Equal("Thun", Typed(client, page, "txbPostalCode", "3600", "txbCity"));
                Assert.Equal("8000", Typed(client, page, "txbCity", "Zürich", "txbPostalCode"));
            }
        }

        [Fact]
        public void ProductSearchFindsTheContactByTheSerialOrAsksForAValue()
        {
            using (var client = Admin())
            {
                const string search = "ContentUpdate/tool/address/ContactSearch.aspx";
                // A single match on the serial redirects straight to that contact's editor; only
                // the end of Location is compared, with the casing the search page writes.
                var found = PostBack(client, search, "SerialTextBox", "SN-4711", "SearchButton", "");
                Assert.Equal(HttpStatusCode.Redirect, found.StatusCode);
                Assert.EndsWith("Address.aspx?contactid=101", found.Headers.Location.OriginalString);

                // With no search field filled the page stays at 200 and shows its message.
                var empty = PostBack(client, search, "SearchButton", "");
                Assert.Equal(HttpStatusCode.OK, empty.StatusCode);
                Assert.Contains("Bitte mindestens ein Suchfeld ausfüllen.", empty.Content.ReadAsStringAsync().Result);
            }
        }

        [Fact]
        public void ProductCategorySearchListsProductsByNameAndSortsThemByAHeaderClick()
        {
            using (var client = Admin())
            {
                const string url = "ContentUpdate/tool/address/ProductCategoriesSearch.aspx", p = "ProductCategoriesSearchControl1$";
                // Wizard steps, each posting all fields read from the previous response: Next,
                // then an image button, which posts its click coordinates as .x and .y instead of
                // a value, then the product search.
                string page = Html(PostBack(client, url, p + "ViewPart1NextButton", "weiter"));
                var f = Fields(page);
                f[p + "NewImageButton.x"] = "1";
                f[p + "NewImageButton.y"] = "1";
                f = Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
                f[p + "ProductSearchButton"] = "x";
                f = Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
                // A sort is a postback on the grid, with the grid as event target and the argument
                // sent as it stands.
                f["__EVENTTARGET"] = p + "SearchResultGrid";
                f["__EVENTARGUMENT"] = "Sort$0 productNr Ascending";
                // Newlines are removed because the pattern's '.' does not cross lines without
                // Singleline; K-100's row must come before B-100's.
                string sorted = Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result).Replace("\n", "");
                Assert.Matches("<td>K-100</td><td>Redaktionskurs</td>.*<td>B-100</td><td>Handbuch Redaktion</td>", sorted);
            }
        }
    }
}
