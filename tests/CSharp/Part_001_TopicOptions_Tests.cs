/*
 * Builds categories, topics, contacts and settings through the back end's admin pages and checks
 * what they store and show, using SQL through Scalar to seed rows and read results. CategoryTopic
 * creates a category with its Status, Expiration and Rights options switched on, holding one
 * topic. Subscribed adds a fresh contact subscribed to that topic, runs a test body with the
 * client, the contact's page, the contact id and the category topic id, and removes its object row
 * afterwards. SaveSetting writes a CU setting through its page, which the SMS test also uses to
 * make the back end drop SMS again.
 */
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact: a contact's topic in a category with the options Status, Expiration and Rights
    /// (ContactCategories.aspx with its validity's calendars, and its page method SaveCategoryTopicRight), and a topic
    /// saved with CU setting SMS 1 (TopicAdmin.aspx).</summary>
    public class Part_001_TopicOptions_Tests
    {
        /// <summary>
        /// Folder of the address pages, relative to the client's base address.
        /// </summary>
        const string Address = "ContentUpdate/tool/address/";

        static int Number(string sql, params object[] nameValues) { return System.Convert.ToInt32(Scalar(sql, nameValues)); }

        /// <summary>
        /// Every page read through Text must answer 200, so a redirect or error fails at the call
        /// that caused it.
        /// </summary>
        static string Text(HttpResponseMessage r) { Assert.Equal(HttpStatusCode.OK, r.StatusCode); return r.Content.ReadAsStringAsync().Result; }

        // a new category with its options on (CategoriesAdmin) holding a new topic (TopicAdmin); returns its category topic
        static int CategoryTopic(HttpClient client, out int category)
        {
            // The unique name is how the new category's id is found again, and the topic gets the
            // same name.
            string name = Unique("Optionen");
            Text(PostBack(client, Address + "CategoriesAdmin.aspx", "txt_name", name, "ddl_status", "1", "ddl_ShowStatus", "1",
                "ddl_ShowExpiration", "1", "ddl_ShowRights", "1", "butSave", ""));
            category = Number("SELECT categories_id FROM NL_CATEGORIES WHERE categories = @n", "@n", name);
            string url = Address + "TopicAdmin.aspx?Tab=1&Category=" + category + "&lang=0";
            // The topic editor's controls carry the ctl01$ prefix.
            Text(PostBack(client, url, "ctl01$txt_name", name, "ctl01$ddl_status", "1", "ctl01$butSave", ""));
            // The category is new, so its highest category topic id is the topic just saved.
            return Number("SELECT MAX(categories_topics_id) FROM NL_CATEGORIES_TOPICS WHERE fk_categories_id = @c", "@c", category);
        }

        // a new person subscribed to the topic, which the person's form (object 2) offers while the action runs
        static void Subscribed(System.Action<HttpClient, string, int, int> action)
        {
            using (var client = Admin())
            {
                int topic = CategoryTopic(client, out _);
                // Fresh contact with status 3 and a unique surname; NewId gives back its id.
                int contact = NewId("INSERT INTO NL_CONTACT (firstname, surname, email, fk_language_id, fk_contactstatus_id, fk_contacttype_id, fk_mailformat_id) " +
                    "VALUES ('Tim', @s, 'tim@example.com', 0, 3, 1, 1)", "@s", Unique("Optionen"));
                // Deleted in finally, so a failing test body does not leave the topic offered on
                // object 2.
                Scalar("INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked, visible) VALUES (2, @t, 0, 1)", "@t", topic);
                try
                {
                    string url = Address + "ContactCategories.aspx?ContactID=" + contact;
                    // The contact is subscribed before the action runs, so each test body starts
                    // with the contact's row in NL_CONTACT_CATEGORIES_TOPICS.
                    Text(PostBack(client, url, "CatTopicID", topic.ToString(), "Save", "x"));
                    action(client, url, contact, topic);
                }
                finally { Scalar("DELETE FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = 2 AND fk_categories_topics_id = @t", "@t", topic); }
            }
        }

        [Fact]
        public void StatusAndDatesOfAContactsTopicAreSavedAndShownAgain()
        {
            Subscribed((client, url, contact, topic) =>
            {
                // Dates are posted as typed, e.g. 01.02.2026, stored as 2026-02-01, and shown
                // again in the typed form; the selected option's value joins contact, topic and
                // status 1.
                string page = Text(PostBack(client, url, "CatTopicID", topic.ToString(), "dateInputFrom", "01.02.2026", "dateInputTo", "31.12.2026", "Save", "x"));
                Assert.Equal("1|2026-02-01|2026-12-31", Scalar("SELECT fk_subscribeStatus_id || '|' || date(valid_from) || '|' || date(valid_to) " +
                    "FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @c AND fk_categories_topics_id = @t", "@c", contact, "@t", topic));
                Assert.Contains("<option selected value=\"" + contact + "-" + topic + "-1\">Test</option>", page);
                Assert.Contains("name=\"dateInputFrom\" value=\"01.02.2026\"", page);
                Assert.Contains("name=\"dateInputTo\" value=\"31.12.2026\"", page);
                // their calendars run on Debian's jQuery and jQuery UI, each loaded once
                foreach (string library in new[] { "/javascript/jquery/jquery.min.js", "/javascript/jquery-ui/jquery-ui.min.js" })
                    Assert.Single(Regex.Matches(page, "src=\"" + library + "\"").Cast<Match>());
                // The calendar is bound by an id of from- followed by hex digits and dashes, so
                // any generated id of that form passes.
                Assert.Matches("\\$\\('#from-[0-9a-f-]+'\\)\\.datepicker\\(", page);

                // no date (or one that is none) is no validity
                Text(PostBack(client, url, "CatTopicID", topic.ToString(), "dateInputFrom", "", "dateInputTo", "32.13.2026", "Save", "x"));
                Assert.Equal(0, Number("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @c AND (valid_from IS NOT NULL OR valid_to IS NOT NULL)", "@c", contact));
            });
        }

        [Fact]
        public void ARightOnATopicIsStoredListedAndRemovedAgain()
        {
            Subscribed((client, url, contact, topic) =>
            {
                // save posts raw JSON fragments: given and taken are each a quoted comma list of
                // topic-right pairs or the literal null, with the contact id sent as a string.
                System.Func<string, string, string> save = (given, taken) => Text(client.PostAsync(Address + "ContactCategories.aspx/SaveCategoryTopicRight",
                    new StringContent("{\"contactId\":\"" + contact + "\",\"checkedRightCatTopic\":" + given + ",\"uncheckedRightCatTopic\":" + taken + "}",
                        System.Text.Encoding.UTF8, "application/json")).Result);
                // listed reads the names of the rights whose boxes are checked, in page order,
                // joined with commas.
                System.Func<string> listed = () => string.Join(",", Regex.Matches(Text(client.GetAsync(url).Result),
                    "<div class='cell-left'>(\\w+)</div><div class='cell-right'><input id='[^']+' checked name='checkedRightCatTopic'").Cast<Match>().Select(m => m.Groups[1].Value));

                // Granting rights 1 and 3 lists Download and Modify; taking 1 away leaves only 3
                // in the table, listed as Modify, so the granted right not taken stays.
                save("\"" + topic + "-1," + topic + "-3\"", "null");
                Assert.Equal("Download,Modify", listed());
                save("null", "\"" + topic + "-1\"");
                Assert.Equal("3", System.Convert.ToString(Scalar("SELECT group_concat(fk_rights_id) FROM NL_CONTACT_CATEGORIES_TOPICS_RIGHTS " +
                    "WHERE fk_contact_id = @c AND fk_categories_topics_id = @t", "@c", contact, "@t", topic)));
                Assert.Equal("Modify", listed());
            });
        }

        // a setting saved in CUSettings.aspx makes the back end read its settings again
        static void SaveSetting(HttpClient client, string key, string value)
        {
            const string url = "ContentUpdate/tool/CUSettings.aspx";
            // btnInsertEntry opens an empty row, which is then filled from that page's form with
            // an id one above the current highest.
            string page = Text(PostBack(client, url, "btnInsertEntry", "x"));
            Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, "txtInsID", System.Convert.ToString(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")),
                "txtInsKey", key, "txtInsValue", value, "btnSave", "x"))).Result);
        }

        [Fact]
        public void WithSmsATopicIsSavedWithItsSmsFields()
        {
            using (var client = Admin())
            {
                CategoryTopic(client, out int category);
                try
                {
                    // Inside try, so the SMS setting is removed again even when an assertion
                    // fails.
                    SaveSetting(client, "SMS", "1");
                    string url = Address + "TopicAdmin.aspx?Tab=1&Category=" + category + "&lang=0";
                    string name = Unique("Sms");
                    // The sender box is checked and the recipient box is not posted, so the topic
                    // stores 1|0|4711 and is listed as Ja, Nein, 4711.
                    string page = Text(PostBack(client, url, "ctl01$txt_name", name, "ctl01$ddl_status", "1", "ctl01$smssenderbox", "on",
                        "ctl01$smscodebox", "4711", "ctl01$butSave", ""));
                    Assert.Equal("1|0|4711", Scalar("SELECT t.smssender || '|' || t.smsrecipient || '|' || t.smscode FROM NL_TOPICS t " +
                        "INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.fk_topics_id = t.topics_id WHERE t.topics = @n AND ct.fk_categories_id = @c", "@n", name, "@c", category));
                    Assert.Matches("<td>" + name + "</td>.*?<td>Ja</td><td>Nein</td><td>4711</td>", page);
                }
                finally
                {
                    // The SMS row is deleted directly in the table, and saving a throwaway unique
                    // key through the page then makes the back end read its settings again without
                    // it.
                    Scalar("DELETE FROM CU_SETTINGS WHERE cu_key = 'SMS'");
                    SaveSetting(client, Unique("Reload"), "1");
                }
            }
        }
    }
}
