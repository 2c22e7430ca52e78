/*
 * Drives a contact's activity, offer and order tabs and the four master-data tabs through HTTP
 * form posts as the administrator, then checks the rows the pages wrote to the database. Each step
 * fetches a page, collects its form fields, sets the fields or event target a browser would send,
 * and posts the form back. New and Edit wrap the two round trips needed to open a blank or an
 * existing entry. Within a test, each post builds on the fields of the previous response, so the
 * steps must run in order.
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
    /// <summary>001 Contact, relation management under /ContentUpdate/tool/address/, driven as the administrator: a
    /// contact's activities and offers (activity.aspx, tabs 0 and 1), the master data (ActivityAdmin.aspx, tabs 0-3).
    /// Seed: activity types 1-2, states 1-2, project type 1 (036); the own company 103 with Anna, the administrator's
    /// contact, as its responsible staff; contact 101 Carla (001).</summary>
    public class Part_001_Relations_Tests
    {
        /// <summary>
        /// The tab number is appended: 0 activity types, 1 project types, 2 activity states, 3
        /// expense labels, matching the controls posted to below.
        /// </summary>
        const string Admin_ = "ContentUpdate/tool/address/ActivityAdmin.aspx?Tab=";

        /// <summary>
        /// The contact is fixed at 101; the tb value appended picks the tab, used here as 0
        /// activities, 1 offers, 2 orders.
        /// </summary>
        const string Activities = "ContentUpdate/tool/address/activity.aspx?ContactID=101&tb=";

        // the page after its "new" image button is pressed
        static Dictionary<string, string> New(HttpClient client, string url, string control)
        {
            var f = Fields(Html(client.GetAsync(url).Result));
            // An image button posts its click point as name.x and name.y, so setting both keys
            // makes the page treat the button as pressed; the values themselves do not matter.
            f[control + "$NewImageButton.x"] = "1";
            f[control + "$NewImageButton.y"] = "1";
            // The second response holds the opened blank entry; its fields are returned so the
            // caller can fill them and post to the same url.
            return Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
        }

        // the page after the "Bearbeiten" of the grid's row that shows the text
        static Dictionary<string, string> Edit(HttpClient client, string url, string control, string text)
        {
            string page = Html(client.GetAsync(url).Result);
            var f = Fields(page);
            // Finds the cell with exactly this text, then lazily the first postback after it that
            // targets a row command ctlNN$ctl00 of the grid; Singleline lets the match cross
            // lines, and if no row matches the target is empty.
            f["__EVENTTARGET"] = Regex.Match(page, "<td>" + text + "</td>.*?__doPostBack\\(&#39;(" + Regex.Escape(control) + "TableGrid\\$ctl\\d+\\$ctl00)", RegexOptions.Singleline).Groups[1].Value;
            return Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
        }

        [Fact]
        public void ActivityAndOfferAreEnteredAndListedButNotWithAWrongDate()
        {
            using (var client = Admin())
            {
                // New opens the grid's row ctl02, whose inputs carry this prefix.
                const string row = "ActivityOverview1$ActivityGrid$ctl02$";
                string notice = Unique("Besuch ");
                Part_001_Tests.CallsAreDefined(client, Activities + "0", Html(client.GetAsync(Activities + "0").Result));
                // opened with the contact's mail as well (m)
                Assert.Equal(HttpStatusCode.OK, client.GetAsync(Activities + "0&m=carla@example.com").Result.StatusCode);
                var f = New(client, Activities + "0", "ActivityOverview1");
                f[row + "NoticeTextBox"] = notice;
                f[row + "ActivityTypeDropDown"] = "2";
                f[row + "UpdateButton"] = "Speichern";
                Assert.Contains("<td>" + notice + "</td>", Html(client.PostAsync(Activities + "0", new FormUrlEncodedContent(f)).Result));
                // The test posts no responsible, so the 1 checked here is the value the save fills
                // in itself.
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT fk_responsible_id FROM CR_ACTIVITY WHERE notice = @n AND fk_contact_id = 101 AND fk_activitytype_id = 2", "@n", notice)));

                f = New(client, Activities + "0", "ActivityOverview1");
                // Day 32 and month 13 are both out of range; the page still answers 200, and the
                // count below shows that no row was written.
                f[row + "DateTextBox"] = "32.13.2026";
                f[row + "NoticeTextBox"] = notice + " falsch";
                f[row + "UpdateButton"] = "Speichern";
                Assert.Equal(HttpStatusCode.OK, client.PostAsync(Activities + "0", new FormUrlEncodedContent(f)).Result.StatusCode);
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM CR_ACTIVITY WHERE notice = @n", "@n", notice + " falsch")));

                notice = Unique("Lizenzangebot ");
                // Offers use a plain form rather than a grid row, so their fields have no row
                // prefix and save through SaveButton.
                f = New(client, Activities + "1", "OffertOverview1");
                f["OffertOverview1$NoticeTextBox"] = notice;
                f["OffertOverview1$Expenses1TextBox"] = "1200";
                f["OffertOverview1$SaveButton"] = "Speichern";
                Assert.Contains("<td>" + notice + "</td>", Html(client.PostAsync(Activities + "1", new FormUrlEncodedContent(f)).Result));
                // The 1200 posted as Expenses1 must come back as licencefee.
                Assert.Equal(1200L, Convert.ToInt64(Scalar("SELECT licencefee FROM CR_OFFER WHERE notice = @n AND fk_contact_id = 101", "@n", notice)));
            }
        }

        [Fact]
        public void OrderIsEnteredWithAProductAndListedButAnUnknownArticleIsNotFound()
        {
            using (var client = Admin())
            {
                const string o = "ProductOverview1$OrderProducts1$";
                var f = New(client, Activities + "2", "ProductOverview1$OrderProducts1");
                f[o + "ArtNrSearchTextBox"] = "X-999";
                f[o + "SearchButton"] = "Suchen";
                Assert.DoesNotContain("SelectButton", Html(client.PostAsync(Activities + "2", new FormUrlEncodedContent(f)).Result));

                // f still carries SearchButton from the search above, so this post searches again
                // with an empty number, and the result lists the products used below.
                f[o + "ArtNrSearchTextBox"] = "";
                f = Fields(Html(client.PostAsync(Activities + "2", new FormUrlEncodedContent(f)).Result));
                // a click on the number's header sorts the found products the other way
                f["__EVENTTARGET"] = o + "SearchResultGrid";
                // The assertion below expects descending order, with K-100 before B-100.
                f["__EVENTARGUMENT"] = "Sort$0 productNr Ascending";
                string found = Html(client.PostAsync(Activities + "2", new FormUrlEncodedContent(f)).Result);
                // Newlines are removed because .* without Singleline stops at a line end.
                Assert.Matches("<td>K-100</td><td>Redaktionskurs</td>.*<td>B-100</td>", found.Replace("\n", ""));
                // Without Singleline, the B-200 cell and its select button's name must share a
                // line; the first SelectButton name after that cell is used.
                string select = Regex.Match(found, "<td>B-200</td>.*?name=\"([^\"]+SelectButton)\"").Groups[1].Value;
                f = Fields(found);
                f[select + ".x"] = "1";
                f[select + ".y"] = "1";
                f = Fields(Html(client.PostAsync(Activities + "2", new FormUrlEncodedContent(f)).Result));
                string serial = Unique("SN-");
                // The chosen product appears as row ctl02 of the order's product grid, where its
                // serial goes before the order is saved.
                f[o + "ProductGrid$ctl02$ProductSerialTextBox"] = serial;
                f[o + "OrderSaveButton"] = "Speichern";
                // A successful order save answers with a redirect, not a page.
                Assert.Equal(HttpStatusCode.Redirect, client.PostAsync(Activities + "2", new FormUrlEncodedContent(f)).Result.StatusCode);
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT o.status FROM SHOP_ORDER o JOIN SHOP_ORDER_PRODUCT p ON p.order_id = o.order_id " +
                    "WHERE p.serial = @s AND o.contact_id = 101 AND p.price = 29.5", "@s", serial)));
                string listed = Html(client.GetAsync(Activities + "2").Result);
                Assert.Contains(serial, listed);

                // the product's quantity edited in the list: price and totals of the product for it
                f = Fields(listed);
                f["__EVENTTARGET"] = "ProductOverview1$ProductGrid";
                // The first Edit$N after the serial is the grid command for this product's row.
                f["__EVENTARGUMENT"] = Regex.Match(listed, serial + ".*?(Edit\\$\\d+)", RegexOptions.Singleline).Groups[1].Value;
                string edited = Html(client.PostAsync(Activities + "2", new FormUrlEncodedContent(f)).Result);
                f = Fields(edited);
                f[Regex.Match(edited, "name=\"([^\"]+QuantityTextBox)\"").Groups[1].Value] = "3";
                // The edit row's Update link posts an empty argument, so __EVENTARGUMENT is
                // cleared next.
                f["__EVENTTARGET"] = Regex.Match(edited, "__doPostBack\\(&#39;([^&]+)&#39;,&#39;&#39;\\)\">Update").Groups[1].Value;
                f["__EVENTARGUMENT"] = "";
                Html(client.PostAsync(Activities + "2", new FormUrlEncodedContent(f)).Result);
                // Quantity 3 at price 29.5 gives a total of 3 × 29.5 = 88.5.
                Assert.Equal(88.5, Convert.ToDouble(Scalar("SELECT total FROM SHOP_ORDER_PRODUCT WHERE serial = @s AND quantity = 3 AND price = 29.5", "@s", serial)));
            }
        }

        [Fact]
        public void MasterDataTabsSaveTheirEntries()
        {
            using (var client = Admin())
            {
                string type = Unique("Besuch "), project = Unique("Schulung "), state = Unique("Wartend "), cost = Unique("Reise ");
                Assert.Contains(type, Html(PostBack(client, Admin_ + "0", "ActivitytypeAdmin1$txt_type", type, "ActivitytypeAdmin1$butSave", "x")));
                // Ids above 2 exclude the seeded types 1-2, and the new type must be stored with
                // language 0.
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT fk_language_id FROM CR_ACTIVITYTYPE WHERE activitytype = @t AND activitytype_id > 2", "@t", type)));
                PostBack(client, Admin_ + "1", "ProjecttypeAdmin1$txt_type", project, "ProjecttypeAdmin1$butSave", "x");
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT businessunit_id FROM CR_PROJECTTYPE WHERE projecttype = @t", "@t", project)));
                PostBack(client, Admin_ + "2", "ActivitystatusAdmin1$txt_statusname", state, "ActivitystatusAdmin1$butSave", "x");
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM CR_ACTIVITYSTATUS WHERE statusname = @t AND activitystatus_id > 2", "@t", state)));
                PostBack(client, Admin_ + "3", "ExpensesLabelAdmin1$txt_expenses1", cost, "ExpensesLabelAdmin1$butSave", "x");
                // The expense label is a text stored under key ExpensesLabel1 for language 0, not
                // a grid entry, so the loop below skips it.
                Assert.Equal(cost, Scalar("SELECT label_value FROM MASK_LABELLING WHERE label_key = 'ExpensesLabel1' AND fk_language_id = 0"));

                // each grid's entry is edited ("Bearbeiten"), saved under a new name, then deleted
                foreach (var (tab, c, box, name, table) in new[] { ("0", "ActivitytypeAdmin1$", "txt_type", type, "CR_ACTIVITYTYPE WHERE activitytype"),
                    ("1", "ProjecttypeAdmin1$", "txt_type", project, "CR_PROJECTTYPE WHERE projecttype"), ("2", "ActivitystatusAdmin1$", "txt_statusname", state, "CR_ACTIVITYSTATUS WHERE statusname") })
                {
                    // Each table string ends with its name column's WHERE, which the queries below
                    // complete with IN or =.
                    var f = Edit(client, Admin_ + tab, c, name);
                    Assert.Equal(name, f[c + box]);
                    f[c + box] = name + "b";
                    f[c + "butSave"] = "x";
                    Html(client.PostAsync(Admin_ + tab, new FormUrlEncodedContent(f)).Result);
                    // Exactly one row under either name shows that the save renamed the entry
                    // instead of adding one; in SQL, @t || 'b' builds the new name.
                    Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM " + table + " IN (@t, @t || 'b')", "@t", name)));
                    f = Edit(client, Admin_ + tab, c, name + "b");
                    Assert.Equal(name + "b", f[c + box]);
                    // Delete first returns a confirmation, and only posting its Ja button from
                    // that page's fields removes the entry.
                    f[c + "butDelete"] = "x";
                    f = Fields(Html(client.PostAsync(Admin_ + tab, new FormUrlEncodedContent(f)).Result));
                    f[c + "butYesDelete"] = "Ja";
                    Html(client.PostAsync(Admin_ + tab, new FormUrlEncodedContent(f)).Result);
                    Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM " + table + " = @t || 'b'", "@t", name)));
                }

                // deleting with no type chosen deletes nothing
                long types = Convert.ToInt64(Scalar("SELECT COUNT(*) FROM CR_ACTIVITYTYPE"));
                // No entry is opened first, so delete and its confirmation run with nothing
                // chosen; the page must answer 200 and the type count must stay the same.
                var asked = Fields(Html(PostBack(client, Admin_ + "0", "ActivitytypeAdmin1$butDelete", "x")));
                asked["ActivitytypeAdmin1$butYesDelete"] = "Ja";
                Assert.Equal(HttpStatusCode.OK, client.PostAsync(Admin_ + "0", new FormUrlEncodedContent(asked)).Result.StatusCode);
                Assert.Equal(types, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM CR_ACTIVITYTYPE")));
            }
        }
    }
}
