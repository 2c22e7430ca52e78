/*
 * Drives the address back end as the administrator over HTTP and checks each effect in the
 * database and in the returned HTML. The deletion test seeds a contact and a pending deletion
 * request for it. It locates that contact's row in the approval grid, selects the row by postback,
 * and then presses deny or accept. The newsletter test seeds 22 dated deliveries to one contact,
 * turns a setting on, and reads the titles off the tab across paging and sorting. Each postback is
 * built from the HTML of the page just received, so the form state carries forward.
 */
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact: the queue of contact deletion requests (PendingContactDeletions.aspx, with 036's
    /// PendingContactChange), which the queue of address changes leaves out, and the contact's newsletter tab paged and
    /// sorted (activity.aspx tb=3, CU setting ContactActivityNewsletterOverview 1).</summary>
    public class Part_001_DeletionQueueAndNewsletterTab_Tests
    {
        const string Address = "ContentUpdate/tool/address/";

        /// <summary>
        /// Any status other than 200 fails the test before the body is read, so every caller only
        /// ever works with a successful page. The body is read by blocking on .Result.
        /// </summary>
        static string Text(HttpResponseMessage r) { Assert.Equal(HttpStatusCode.OK, r.StatusCode); return r.Content.ReadAsStringAsync().Result; }

        static string Post(HttpClient client, string url, string page, params string[] changes)
        {
            // The form is built from the given page plus the name/value pairs, so the page passed
            // in must be the one this postback belongs to.
            return Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, changes))).Result);
        }

        static int Contact(string surname)
        {
            // Status 3 is the value the denied case later expects to remain unchanged. The email
            // is derived from the surname, so each unique surname gives its own address.
            return NewId("INSERT INTO NL_CONTACT (firstname, surname, email, fk_language_id, fk_contactstatus_id, fk_contacttype_id, fk_mailformat_id) " +
                "VALUES ('Lea', @s, @e, 0, 3, 1, 1)", "@s", surname, "@e", surname + "@example.com");
        }

        [Fact]
        public void AnAcceptedDeletionRequestSetsTheContactToStatus99AndADeniedOneKeepsItBothLeaveTheQueues()
        {
            const string url = Address + "PendingContactDeletions.aspx";
            using (var client = Admin())
                foreach (string button in new[] { "btnDeny", "btnAccept" })
                {
                    string surname = Unique("Loesch");
                    int contact = Contact(surname);
                    // the deletion request, as 036's Contact.SaveContactDeletionRequestToHistory writes it for another host
                    int request = NewId("INSERT INTO _CUB_log_NL_CONTACT (fk_contact_id, version, modification_type, IsChangeRequest, firstname, surname, email, fk_language_id) " +
                        "VALUES (@c, 1, 'DeleteContactRequest', 1, 'Lea', @s, 'x@example.com', 0)", "@c", contact, "@s", surname);
                    string page = Text(client.GetAsync(url).Result);
                    // Keeps only the grid's table markup, cuts it at the first occurrence of the
                    // surname, and counts the Select$ links before that point. If each row's
                    // select link comes before its surname and the contact sits in the third row,
                    // three links are counted and the zero-based row is 2.
                    int row = Regex.Matches(Regex.Match(page, "id=\"GridViewContactDeletionsToApprove\".*?</table>", RegexOptions.Singleline).Value
                        .Split(new[] { surname }, System.StringSplitOptions.None)[0], "Select\\$").Count - 1;
                    // The row is selected first because the deny and accept buttons act on the
                    // selected row.
                    page = Post(client, url, page, "__EVENTTARGET", "GridViewContactDeletionsToApprove", "__EVENTARGUMENT", "Select$" + row);
                    page = Post(client, url, page, button, "x");
                    Assert.Contains(button == "btnAccept" ? "Die Änderung wurde übernommen." : "Die Änderung wurde abgelehnt.", page);
                    Assert.DoesNotContain(surname, page);
                    // Accept moves the contact to status 99, while deny leaves the 3 set by
                    // Contact.
                    Assert.Equal(button == "btnAccept" ? 99 : 3, System.Convert.ToInt32(Scalar("SELECT fk_contactstatus_id FROM NL_CONTACT WHERE contact_id = @c", "@c", contact)));
                    // Both outcomes rewrite the request's modification_type with a Deleted prefix,
                    // and that is what takes it out of the queue.
                    Assert.Equal("DeletedDeleteContactRequest", Scalar("SELECT modification_type FROM _CUB_log_NL_CONTACT WHERE _CUB_log_NL_CONTACT_id = @r", "@r", request));
                    // nor does it stand in the queue of address changes
                    Assert.DoesNotContain(surname, Text(client.GetAsync(Address + "PendingContactChanges.aspx").Result));
                }
        }

        [Fact]
        public void TheNewsletterTabPagesAndSorts()
        {
            // 22 deliveries sent to a new contact (the send task's rows), one a day
            int contact = Contact(Unique("Leser"));
            // Each delivery row below uses this one id both as newsletterdelivery_id and as
            // newsletter_id.
            int newsletter = NewObj(Unique("Newsletter"), 23, 2);
            for (int i = 0; i < 22; i++)
            {
                int delivery = NewId("INSERT INTO NL_DELIVERY (newsletterdelivery_id, newsletter_id, fk_language_id, obj_type, Titel) VALUES (@o, @o, 0, 23, @t)",
                    "@o", newsletter, "@t", "Titel" + i.ToString("00"));
                // created moves forward one day per i, so i = 21 is the newest delivery.
                Scalar("INSERT INTO NL_DELIVERY_CONTACT (fk_delivery_id, fk_contact_id, status, created) VALUES (@d, @c, 1, DATEADD(day, @i, '2026-01-01'))",
                    "@d", delivery, "@c", contact, "@i", i);
            }
            string url = Address + "activity.aspx?tb=3&ContactID=" + contact;
            // Collects the two-digit suffixes of the title spans in page order, joined by commas.
            System.Func<string, string> titles = page => string.Join(",", Regex.Matches(page, ">Titel(\\d\\d)</span>").Cast<Match>().Select(m => m.Groups[1].Value));
            using (var client = Admin())
            {
                try
                {
                    // The setting is turned on before the first GET, so the tab renders in its
                    // paged and sorted form.
                    SaveSetting(client, "ContactActivityNewsletterOverview", "1");
                    string first = Text(client.GetAsync(url).Result);
                    // The default order is newest first, with 20 rows per page: 21 down to 02. The
                    // second page holds the remaining 01 and 00.
                    Assert.Equal("21,20,19,18,17,16,15,14,13,12,11,10,09,08,07,06,05,04,03,02", titles(first));
                    Part_001_Tests.CallsAreDefined(client, url, first);
                    // Pulls out the postback target of the pager link labelled 2, matching the ctl
                    // number because it is not fixed.
                    string next = Regex.Match(first, "__doPostBack\\(&#39;(NewsletterOverview1\\$pageDelivery\\$ctl\\d+)&#39;,&#39;&#39;\\)\">2<").Groups[1].Value;
                    Assert.Equal("01,00", titles(Post(client, url, first, "__EVENTTARGET", next)));
                    string sort = Regex.Match(first, "__doPostBack\\(&#39;(NewsletterOverview1\\$dgdDelivery\\$ctl\\d+\\$lnkTitle)&#39;").Groups[1].Value;
                    // Clicking the title header sorts ascending, so the first page shows 00
                    // through 19.
                    Assert.Equal("00,01,02,03,04,05,06,07,08,09,10,11,12,13,14,15,16,17,18,19", titles(Post(client, url, first, "__EVENTTARGET", sort)));
                    // a click of the reader's in them (each delivery of the newsletter counts it) opens its sub-entries
                    Scalar("INSERT INTO NL_DELIVERY_CLICKACTION (fk_newsletterdelivery_id, fk_contact_id) VALUES (@o, @c)", "@o", newsletter, "@c", contact);
                    // The page is fetched again so the click just inserted is shown.
                    string clicked = Text(client.GetAsync(url).Result);
                    Assert.Contains("onclick=\"ShowDeliverySubEntry(", clicked);
                    Part_001_Tests.CallsAreDefined(client, url, clicked);
                }
                finally
                {
                    // The setting row is deleted directly. Then a throwaway unique key is saved
                    // through the page, which makes the back end reread its settings, so later
                    // tests no longer see the overview switched on.
                    Scalar("DELETE FROM CU_SETTINGS WHERE cu_key = 'ContactActivityNewsletterOverview'");
                    SaveSetting(client, Unique("Reload"), "1");
                }
            }
        }

        // a setting saved in CUSettings.aspx makes the back end read its settings again
        static void SaveSetting(HttpClient client, string key, string value)
        {
            const string url = "ContentUpdate/tool/CUSettings.aspx";
            // The inner post presses insert to open an entry row. The outer post fills in the id
            // as the current maximum plus one, along with the key and value, and saves.
            Post(client, url, Post(client, url, Text(client.GetAsync(url).Result), "btnInsertEntry", "x"), "txtInsID",
                System.Convert.ToString(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")), "txtInsKey", key, "txtInsValue", value, "btnSave", "x");
        }
    }
}
