/*
 * Drives the address tool over HTTP as a browser would and checks both the pages and the rows they
 * leave behind. One test prepares a delivery, a web address and a form hash for contact 102, then
 * reads the contact overview by that hash. Another turns on a setting and makes a topic with
 * chosen languages. The last sends two registrations with one email through the approval queue.
 * Shared data each test changes is put back in a finally block.
 */
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact under /ContentUpdate/tool/address/: a contact's overview by its public access hash
    /// (ContactOverview), and a registration on form 2 that waits for approval (PendingNewContacts).</summary>
    public class Part_001_Approval_Tests
    {
        const string Address = "ContentUpdate/tool/address/";

        /// <summary>
        /// Fails the test on any status but 200 before it reads the body. Expected redirects, such
        /// as the 302 to the login page, are therefore checked on the raw response.
        /// </summary>
        static string Text(HttpResponseMessage r) { Assert.Equal(HttpStatusCode.OK, r.StatusCode); return r.Content.ReadAsStringAsync().Result; }

        [Fact]
        public void ContactOverviewShowsTheContactOfItsHashOnly()
        {
            // a delivery of the start page (3) to Sami (102, subscribed through form 1), as the delivery task records it
            int delivery = NewId("INSERT INTO NL_DELIVERY (newsletter_id, fk_obj_id, fk_language_id, status, test) VALUES (3, 3, 0, 1, 0)");
            // Links the new delivery to contact 102 so the overview's newsletter grid has a row to
            // show. It needs the id returned by the insert above.
            Scalar("INSERT INTO NL_DELIVERY_CONTACT (fk_delivery_id, fk_contact_id, status) VALUES (@d, 102, 1)", "@d", delivery);
            using (var client = Admin())
            {
                // his web address; then form 1's access by hash switched on (FormSettings) gives its contacts the form's hash
                PostBack(client, Address + "address.aspx?ContactID=102", "AddressControl1$txbWeb", "www.simser.example.com", "AddressControl1$butSave", "");
                // Must run before the query below, which reads the hash row this save is expected
                // to create for contact 102 and form 1.
                PostBack(client, Address + "FormSettings.aspx?form=1&obj_id=", "formSettings1$chkActivateHash", "on", "formSettings1$butSave", "x");
                string hash = System.Convert.ToString(Scalar("SELECT Hash FROM CONT_Data_ContactPublicAccessHash WHERE fk_CONT_Data_Contact_id = 102 AND fk_FORM_Base_Form_id = 1"));
                string page = Text(client.GetAsync(Address + "ContactOverview.aspx?hash=" + hash).Result);
                Assert.Contains("Simser", page);
                Part_001_Tests.CallsAreDefined(client, Address + "ContactOverview.aspx?hash=" + hash, page);
                Assert.Contains("<span>Herr</span>", page);
                Assert.Contains("<a href=\"mailto:sami.simser@example.com\">", page);
                Assert.Contains("<a href=\"http://www.simser.example.com\" target=\"_window\">", page);
                // the fields form 1 does not show: the company, and the info panel, which has none of its fields
                Assert.DoesNotContain("ctrlOverview_txbCompany\"", page);
                Assert.DoesNotContain("ctrlOverview_rowLanguageID", page);
                Assert.Contains("name=\"CatTopicID\"", page);
                // The non-greedy Singleline match runs from the delivery grid's id to its first
                // closing table tag. The start page's name must therefore sit inside that grid,
                // not elsewhere on the page.
                Assert.Contains(">Startseite</span>", Regex.Match(page, "id=\"NewsletterOverview1_dgdDelivery\".*?</table>", RegexOptions.Singleline).Value);

                // Read without Text because the expected answer is a 302 whose Location points to
                // the login page.
                var unknown = client.GetAsync(Address + "ContactOverview.aspx?hash=unknown").Result;
                Assert.Equal(HttpStatusCode.Found, unknown.StatusCode);
                Assert.Contains("login.aspx", unknown.Headers.Location.OriginalString);
            }
        }

        // a setting saved in CUSettings.aspx makes the back end read its settings again
        static void SaveSetting(HttpClient client, string key, string value)
        {
            const string url = "ContentUpdate/tool/CUSettings.aspx";
            // Presses the insert button on the freshly loaded page. The answer is the page with
            // the entry row that the next post fills.
            string page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(Text(client.GetAsync(url).Result), "btnInsertEntry", "x"))).Result);
            // The new id is one above the highest stored, read from the database just before the
            // post.
            Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, "txtInsID", System.Convert.ToString(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")),
                "txtInsKey", key, "txtInsValue", value, "btnSave", "x"))).Result);
        }

        [Fact]
        public void TopicWithIndividualLanguagesIsMadeWhenTheSettingIsOn()
        {
            using (var client = Admin())
            {
                // Turned on before the topic page loads, because that page is searched for the
                // chkIndLanguage field just below.
                SaveSetting(client, "individualTopicLanguage", "1");
                string name = Unique("Tagung");
                try
                {
                    const string url = Address + "TopicAdmin.aspx?Tab=1&Category=2&lang=0";
                    string page = Text(client.GetAsync(url).Result);
                    // The fields carry a generated container prefix, taken from the checkbox's
                    // name. Every posted field is built from it, for example prefix plus
                    // $txt_name.
                    string c = Regex.Match(page, "name=\"(\\w+)\\$chkIndLanguage\"").Groups[1].Value;
                    // Ticks languages 1 and 2 and posts the non-numeric position abc. The query
                    // below expects position 0 for it.
                    page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, c + "$txt_name", name, c + "$ddl_status", "1", c + "$chkIndLanguage", "on",
                        c + "$chkListLanguages$0", "1", c + "$chkListLanguages$1", "2", c + "$txtPosition", "abc", c + "$butSave", ""))).Result);
                    Assert.Contains(name + "</td><td>1</td><td>Deutsch, Englisch</td>", page);
                    // The inner query sorts the language ids before group_concat joins them, so
                    // the expected string is 1,2.
                    Assert.Equal("1,2", Scalar("SELECT group_concat(l.fk_CUB_LANGUAGES_ID) FROM (SELECT l.fk_CUB_LANGUAGES_ID FROM _CUB_TOPICS_LANGUAGES l " +
                        "INNER JOIN NL_TOPICS t ON t.topics_id = l.fk_NL_topics_id WHERE t.topics = @n AND t.individualLanguage = 1 AND t.position = 0 " +
                        "AND l.status = 1 ORDER BY 1) l", "@n", name));
                }
                finally
                {
                    // the topic goes again, so that no other test takes its id for a topic of individual languages
                    Scalar("DELETE FROM _CUB_TOPICS_LANGUAGES WHERE fk_NL_topics_id IN (SELECT topics_id FROM NL_TOPICS WHERE topics = @n); " +
                        "DELETE FROM NL_CATEGORIES_TOPICS WHERE fk_topics_id IN (SELECT topics_id FROM NL_TOPICS WHERE topics = @n); " +
                        "DELETE FROM NL_TOPICS WHERE topics = @n", "@n", name);
                    // Deleted straight in the database, which the back end only notices once it
                    // reads its settings again.
                    Scalar("DELETE FROM CU_SETTINGS WHERE cu_key = 'individualTopicLanguage'");
                    // Saving any new unique key through the page causes that reread, so the
                    // deleted setting stops applying to later tests.
                    SaveSetting(client, Unique("Reload"), "1");
                }
            }
        }

        [Fact]
        public void PendingNewContactIsAcceptedWithItsTopicAndASecondWithTheSameEmailRefusedThenDenied()
        {
            // form 2's address form asks for approval (its container's field UseChangeRequestApproval), as the CU editor sets it
            int field = NewObj("UseChangeRequestApproval", 5, System.Convert.ToInt32(Scalar("SELECT obj_id FROM OBJ WHERE objname = 'nl_address_B_2'")));
            // The flag takes two rows: a LongText property value for the new field, then a
            // LONGTEXT row holding 1 under that value's id.
            int value = NewId("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 1, 0, 'LongText')", "@o", field);
            Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (@v, '1')", "@v", value);
            try
            {
                string email = Unique("neu") + "@example.com";
                foreach (string name in new[] { "Petra", "Paula" })
                {
                    // Each registration uses a fresh anonymous client and must answer with a
                    // redirect, though nothing reaches NL_CONTACT yet.
                    var saved = PostBack(Client(), "nlreg.aspx?fi=2", "NLRegistration1$txbFirstName", name, "NLRegistration1$txbSurName", "Pending",
                        "NLRegistration1$txbEmail", email, "CatTopicID", "2", "NLRegistration1$butSave", "Speichern");
                    Assert.Equal(HttpStatusCode.Found, saved.StatusCode);
                }
                Assert.Equal(0, System.Convert.ToInt32(Scalar("SELECT COUNT(*) FROM NL_CONTACT WHERE email = @e", "@e", email)));

                using (var client = Admin())
                {
                    const string url = Address + "PendingNewContacts.aspx";
                    string page = null;
                    foreach (string name in new[] { "Petra", "Paula" })
                    {
                        page = Text(client.GetAsync(url).Result);
                        // Cuts the grid's markup at the first occurrence of the email and counts
                        // the Select$ links before it, that row's own link included. With two rows
                        // above it the count is 3, so Select$2 is posted.
                        int row = Regex.Matches(Regex.Match(page, "id=\"GridViewNewContactsToApprove\".*?</table>", RegexOptions.Singleline).Value
                            .Split(new[] { email }, System.StringSplitOptions.None)[0], "Select\\$").Count;
                        page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, "__EVENTTARGET", "GridViewNewContactsToApprove",
                            "__EVENTARGUMENT", "Select$" + (row - 1)))).Result);
                        Assert.Contains("value=\"" + name + "\"", page);
                        // Continuing accepts the first registration. It refuses the second,
                        // because the email now belongs to an active contact.
                        page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, "btnContinueWithTheNextStep", ""))).Result);
                        Assert.Contains(name == "Petra" ? "Die Änderung wurde übernommen." : "is already used by an existing active contact", page);
                    }
                    // The refused entry is still on the page, so denying there closes it.
                    Assert.Contains("Die Änderung wurde abgelehnt.", Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, "btnDeny", ""))).Result));
                }
                // Only the accepted first name comes back for the email, so the second never
                // became a contact.
                Assert.Equal("Petra", Scalar("SELECT group_concat(firstname) FROM NL_CONTACT WHERE email = @e", "@e", email));
                Assert.Equal("RejectedNewContact", Scalar("SELECT modification_type FROM _CUB_log_NL_CONTACT WHERE email = @e AND firstname = 'Paula'", "@e", email));
                Assert.Equal(1, System.Convert.ToInt32(Scalar("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS t INNER JOIN NL_CONTACT c " +
                    "ON c.contact_id = t.fk_contact_id WHERE c.email = @e AND t.fk_categories_topics_id = 2 AND t.checked = 1", "@e", email)));
            }
            finally
            {
                // Detaches the approval field, so later tests see form 2 without approval.
                Scalar("DELETE FROM OBJ_RELATIONS WHERE child_obj_id = @o", "@o", field);
            }
        }
    }
}
