/*
 * Exercises the less common address tool screens through posts shaped like a browser's and checks
 * both the pages and the rows written. Most tests start from a fresh contact that Register makes
 * on the public form, so they touch no seeded contact. Post builds a body from every field of the
 * previous page, and SaveSetting uses it to add a back-end setting. Tests that change settings,
 * texts or workflow connections undo them in a finally block. Saving a unique key afterwards makes
 * the back end read its settings again.
 */
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact under /ContentUpdate/tool/address/, with 036 and the stand-in: a contact's topic tab (unsubscribe
    /// log, topic texts), the search wizard's lists, product categories, the confirmation workflow, documents on the Info
    /// tab, mutations, the overview by hash and the survey overview.</summary>
    public class Part_001_ContactTools_Tests
    {
        const string Address = "ContentUpdate/tool/address/";

        static int Number(string sql, params object[] nameValues) { return System.Convert.ToInt32(Scalar(sql, nameValues)); }

        /// <summary>
        /// Fails on any status but 200 before reading the body.
        /// </summary>
        static string Text(HttpResponseMessage r) { Assert.Equal(HttpStatusCode.OK, r.StatusCode); return r.Content.ReadAsStringAsync().Result; }

        // the page's fields as a browser posts them (no plain buttons), encoded without the length limit of Mono's Uri escaping
        static string Post(HttpClient client, string url, string page, params string[] changes)
        {
            // Fields gives the page's fields by name, and the changes are set over them.
            var f = Fields(page);
            // Steps through name, value pairs. With an odd count, the last name has no value and
            // is skipped; for example, three items use only the first pair.
            for (int i = 0; i < changes.Length - 1; i += 2) f[changes[i]] = changes[i + 1];
            // Inputs of type button are dropped, since a browser does not post them.
            foreach (Match m in Regex.Matches(page, "<input[^>]*type=\"button\"[^>]*>")) f.Remove(Regex.Match(m.Value, "name=\"([^\"]+)\"").Groups[1].Value);
            var body = new List<string>();
            // Encodes each name and value on its own and joins them with & into a form body.
            foreach (var kv in f) body.Add(WebUtility.UrlEncode(kv.Key) + "=" + WebUtility.UrlEncode(kv.Value));
            // Goes through Text, so a redirect fails the test. Saves that expect one post
            // FormUrlEncodedContent directly instead.
            return Text(client.PostAsync(url, new StringContent(string.Join("&", body), System.Text.Encoding.UTF8, "application/x-www-form-urlencoded")).Result);
        }

        // a contact registered on the public form (form 1: active with its topic; form 2: waiting for confirmation)
        static int Register(int form, string surname, string topic)
        {
            // A unique email, so the lookup after the save finds this contact.
            string email = Unique("k") + "@example.com";
            var saved = PostBack(Client(), "nlreg.aspx?fi=" + form, "NLRegistration1$txbFirstName", "Kim", "NLRegistration1$txbSurName", surname,
                "NLRegistration1$txbEmail", email, "CatTopicID", topic, "NLRegistration1$butSave", "Speichern");
            // The public form answers a successful save with a redirect.
            Assert.Equal(HttpStatusCode.Found, saved.StatusCode);
            // The contact row exists right after the save, for form 2 as well.
            return System.Convert.ToInt32(Scalar("SELECT contact_id FROM NL_CONTACT WHERE email = @e", "@e", email));
        }

        // a setting saved in CUSettings.aspx makes the back end read its settings again
        static void SaveSetting(HttpClient client, string key, string value)
        {
            const string url = "ContentUpdate/tool/CUSettings.aspx";
            // Presses the insert button on the freshly loaded page. It then fills and saves the
            // entry row with an id one above the highest stored.
            string page = Post(client, url, Text(client.GetAsync(url).Result), "btnInsertEntry", "x");
            Post(client, url, page, "txtInsID", System.Convert.ToString(Scalar("SELECT MAX(cu_settings_id) + 1 FROM CU_SETTINGS")),
                "txtInsKey", key, "txtInsValue", value, "btnSave", "x");
        }

        [Fact]
        public void UntickedTopicIsLoggedAndShowsItsUnsubscribeDate()
        {
            // Registered on form 1 with topic 1, so topic 1 starts checked.
            int contact = Register(1, "Abmelder", "1");
            string url = Address + "ContactCategories.aspx?ContactID=" + contact;
            using (var client = Admin())
            {
                // topic 1 unticked, topic 2 ticked
                string page = Text(PostBack(client, url, "CatTopicID", "2", "Save", "Speichern"));
                // Unticking keeps topic 1's row, with checked 0, rather than deleting it.
                Assert.Equal(0, Number("SELECT checked FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @c AND fk_categories_topics_id = 1", "@c", contact));
                // Only the unticked topic gets an unsubscribe row, and the newly ticked topic 2
                // gets none.
                Assert.Equal(1, Number("SELECT COUNT(*) FROM NL_CATEGORIES_TOPICS_UNSUBSCRIBE WHERE fk_contact_id = @c AND fk_categories_topics_id = 1", "@c", contact));
                Assert.Equal(0, Number("SELECT COUNT(*) FROM NL_CATEGORIES_TOPICS_UNSUBSCRIBE WHERE fk_contact_id = @c AND fk_categories_topics_id = 2", "@c", contact));
                page = Text(client.GetAsync(url).Result);
                // Once reloaded, the unticked topic shows its unsubscribe date in a padded div
                // after its label.
                Assert.Matches("value=\"1\" name=\"CatTopicID\" ><span>[^<]*<div style='padding-left:18px'>\\d\\d\\.\\d\\d\\.\\d{4} ", page);
            }
        }

        [Fact]
        public void TopicTextShowsOnTheContactsTabInItsLanguage()
        {
            // the public site reads its settings once: it has read them before the individual topic languages go on
            Text(Client().GetAsync("nlreg.aspx?fi=1").Result);
            using (var client = Admin())
            {
                try
                {
                    // Makes the category and topic pages offer the text checkboxes posted below.
                    SaveSetting(client, "CategoryTextEditable", "1");
                    // the category "Newsletter" may have texts, in German and in English
                    const string categories = Address + "CategoriesAdmin.aspx";
                    // The event target opens the grid's first row for editing, as clicking its
                    // link would.
                    string page = Post(client, categories, Text(client.GetAsync(categories).Result), "__EVENTTARGET", "TableGrid$ctl01$ctl00");
                    Post(client, categories, page, "chkEditText", "on", "butSave", "x");
                    // Choosing language 3 posts back through the dropdown's event target, so the
                    // next save stores the flag for that language.
                    page = Post(client, categories, page, "ddl_fk_language_id", "3", "__EVENTTARGET", "ddl_fk_language_id");
                    Post(client, categories, page, "chkEditText", "on", "butSave", "x");
                    // its topic "Produkte" gets a text in both
                    const string topics = Address + "TopicAdmin.aspx?Tab=1&Category=1&lang=0";
                    // The topic page's fields carry the prefix ctl01. The same steps follow: a
                    // German text first, then an English one after language 3 is chosen.
                    page = Post(client, topics, Text(client.GetAsync(topics).Result), "__EVENTTARGET", "ctl01$TableGrid$ctl01$ctl00");
                    page = Post(client, topics, page, "ctl01$chkShowText", "on", "ctl01$FreeTextBox1", "<p>Neues im Sortiment</p>", "ctl01$butSave", "x");
                    page = Post(client, topics, page, "ctl01$ddl_fk_language_id", "3", "__EVENTTARGET", "ctl01$ddl_fk_language_id");
                    Post(client, topics, page, "ctl01$chkShowText", "on", "ctl01$FreeTextBox1", "<p>New in the range</p>", "ctl01$butSave", "x");

                    // Turned on only once the texts exist. The contact tab then takes its language
                    // from lang.
                    SaveSetting(client, "individualTopicLanguage", "1");
                    string url = Address + "ContactCategories.aspx?ContactID=101&lang=";
                    page = Text(client.GetAsync(url + "0").Result);
                    Assert.Contains("<div class=\"TopicTextAdmin\" id=\"TopicText1\"><p>Neues im Sortiment</p></div>", page);
                    Part_001_Tests.CallsAreDefined(client, url + "0", page);
                    // Language 3 shows the English text in the same TopicText1 block.
                    Assert.Contains("<div class=\"TopicTextAdmin\" id=\"TopicText1\"><p>New in the range</p></div>", Text(client.GetAsync(url + "3").Result));
                }
                finally
                {
                    // Removes both settings and resets the text flags of topic 1 and category 1 in
                    // the database. The save after it makes the back end reread its settings.
                    Scalar("DELETE FROM CU_SETTINGS WHERE cu_key IN ('CategoryTextEditable', 'individualTopicLanguage'); " +
                        "UPDATE NL_TOPICS SET text = NULL, showtext = 0 WHERE topics_id = 1; UPDATE NL_CATEGORIES SET edittext = 0 WHERE categories_id = 1");
                    SaveSetting(client, Unique("Reload"), "1");
                }
            }
        }

        [Fact]
        public void SearchWizardListsShowTheirNames()
        {
            using (var client = Admin())
            {
                const string p = "ContactCategoriesSearchControl1$";
                // a new search category (none of those other tests made is chosen)
                string page = Text(PostBack(client, Address + "ContactCategoriesSearch.aspx", p + "CategoriesRadioButtonList", null, p + "ViewPart1NextButton", "weiter"));
                // Each dropdown is cut from its select name to its closing tag. Regex.Escape is
                // needed because the prefix contains $, a pattern anchor.
                Assert.Contains("<option value=\"2\">Frau</option>", Regex.Match(page, "name=\"" + Regex.Escape(p) + "ddlSalutationID\".*?</select>", RegexOptions.Singleline).Value);
                Assert.Contains("<option value=\"3\">English</option>", Regex.Match(page, "name=\"" + Regex.Escape(p) + "ddlLanguageID\".*?</select>", RegexOptions.Singleline).Value);
                Assert.Contains(">Aktiv</option>", Regex.Match(page, "name=\"" + Regex.Escape(p) + "ddlContactStatus\".*?</select>", RegexOptions.Singleline).Value);
            }
        }

        [Fact]
        public void AssignedProductCategoryIsListedUnderItsMainCategory()
        {
            int contact = Register(1, "Kursfan", "1");
            string url = Address + "AssignedContactProductCategories.aspx?lang=0&cid=" + contact;
            using (var client = Admin())
            {
                // Before any assignment, the page lists no such category.
                Assert.DoesNotContain("Online-Kurse", Text(client.GetAsync(url).Result));
                // assigned twice: kept once
                Text(client.GetAsync(url + "&add=4").Result);
                // The second add of the same id shows the category under its main category, and
                // the table still holds one row for the contact.
                Assert.Contains(">Online-Kurse</span>", Text(client.GetAsync(url + "&add=4").Result));
                Assert.Equal(1, Number("SELECT COUNT(*) FROM web_contact_Productcategory WHERE fk_contact_id = @c", "@c", contact));
                // With lang=3 the same assignment shows its English name.
                Assert.Contains(">Online courses</span>", Text(client.GetAsync(url.Replace("lang=0", "lang=3")).Result));
            }
        }

        [Fact]
        public void ContactWaitingForConfirmationIsConfirmedThroughTheWorkflowOfItsEvent()
        {
            int contact = Register(2, "Wartend", "2");
            using (var client = Admin())
            {
                // Before the event has a workflow, the contact page offers no workflow link.
                Assert.DoesNotContain("opencontactworkflowwindow('", Text(client.GetAsync(Address + "address.aspx?ContactID=" + contact).Result));
                try
                {
                    // the standard workflow connected to the contact mask's event ConfirmContact (its workflow tab)
                    const string tab = "ContentUpdate/tool/workflow.aspx?obj_id=101";
                    // Selecting the grid's row opens its editor, whose dropdown wf7 must then be
                    // present. Choosing 1 and posting the same event target saves it.
                    string page = Post(client, tab, Text(client.GetAsync(tab).Result), "__EVENTTARGET", "EventRoleGrid$ctl02$ctl00");
                    Assert.Contains("name=\"EventRoleGrid$ctl02$wf7\"", page);
                    Post(client, tab, page, "EventRoleGrid$ctl02$wf7", "1", "__EVENTTARGET", "EventRoleGrid$ctl02$ctl00");

                    page = Text(client.GetAsync(Address + "address.aspx?ContactID=" + contact).Result);
                    Assert.Contains("function opencontactworkflowwindow(", page);
                    // The call's arguments are HTML-encoded quotes around object id 101, the new
                    // contact's id and the event name.
                    Assert.Contains("opencontactworkflowwindow(&#39;101&#39;, &#39;" + contact + "&#39;, &#39;ConfirmContact&#39;)", page);
                    // an active contact is not offered
                    Assert.DoesNotContain("opencontactworkflowwindow(&#39;", Text(client.GetAsync(Address + "address.aspx?ContactID=101").Result));

                    string url = Address + "contactworkflow.aspx?objid=101&eventname=ConfirmContact&contactid=" + contact;
                    // Starting the workflow answers with a page that closes its window on load.
                    page = Text(PostBack(client, url, "StartButton", "Start"));
                    Assert.Contains("onload=\"closecontactworkflowwindow()\"", page);
                    // The task keeps the contact's id as XML in its data.
                    Assert.Equal("<task><contactid>" + contact + "</contactid></task>", Scalar("SELECT t.data FROM OBJ_WORKFLOW_TASK t " +
                        "INNER JOIN OBJ_WORKFLOW w ON w.obj_workflow_id = t.obj_workflow_id WHERE w.obj_id = 101 AND w.event_id = 105 AND t.data IS NOT NULL"));
                }
                finally
                {
                    // Removes the connection so other tests see the event without a workflow.
                    Scalar("DELETE FROM OBJ_WORKFLOW WHERE obj_id = 101 AND event_id = 105");
                }
            }
        }

        [Fact]
        public void DocumentIsAddedEditedAndDeletedOnTheInfoTabAndACancelAddsNone()
        {
            int contact = Register(1, "Dokumentiert", "1");
            string url = Address + "Info.aspx?page_ID=10171&ContactID=" + contact;
            using (var client = Admin())
            {
                string page = Text(client.GetAsync(url).Result);
                // The grid's generated prefix is read from its id. The image button's click is
                // posted as x and y coordinates.
                string part = Regex.Match(page, "id=\"(\\w+)_ContentGrid\"").Groups[1].Value;
                var f = Form(page, part + "$NewImageButton.x", "1", part + "$NewImageButton.y", "1");
                string form = Text(client.PostAsync(url, new FormUrlEncodedContent(f)).Result);
                Assert.Contains("<label>Titel</label>", form);
                // the form's check before it posts (ValidateFormFields) refuses a date that is no date
                Part_001_Tests.CallsAreDefined(client, url, form);
                // A JavaScript engine runs the form's own check. The stub document hands out one
                // element per id, created on first use with an empty value and a style object.
                // getElementsByName wraps that element in a one-item array.
                var check = new Jint.Engine();
                check.Execute("var els = {}, document = { getElementById: function (id) { return els[id] || (els[id] = { value: '', style: {} }); } };" +
                    "document.getElementsByName = function (n) { return [document.getElementById(n)]; };");
                // Runs only the script block that defines ValidateFormFields.
                foreach (Match m in Regex.Matches(form, "<script type=\"text/javascript\">(.*?)</script>", RegexOptions.Singleline))
                    if (m.Value.Contains("function ValidateFormFields(")) check.Execute(m.Groups[1].Value);
                // A day its month does not have must make the check return false, and a real day
                // true. The results are compared as strings.
                check.Execute("els.datum = { value: '31.02.2026', style: {} };");
                Assert.Equal("false", check.Evaluate("ValidateFormFields()").ToString());
                check.Execute("els.datum.value = '01.02.2026';");
                Assert.Equal("true", check.Evaluate("ValidateFormFields()").ToString());
                // Cancelling with a title filled in must add no document.
                Post(client, url, form, "titel", "Mietvertrag", part + "$CancelButton", "x");
                Assert.Equal(0, Number("SELECT COUNT(*) FROM CR_DOCUMENT WHERE fk_contact_id = @c", "@c", contact));

                // A successful save answers with a redirect, so it is posted directly rather than
                // through Post.
                Assert.Equal(HttpStatusCode.Found, client.PostAsync(url, new FormUrlEncodedContent(Form(form, "titel", "Mietvertrag", "datum", "01.02.2026",
                    part + "$SaveButton", "x"))).Result.StatusCode);
                Assert.Equal(1, Number("SELECT COUNT(*) FROM CR_DOCUMENT WHERE fk_contact_id = @c", "@c", contact));
                Assert.Contains("Mietvertrag", Regex.Match(Text(client.GetAsync(url).Result), "id=\"" + part + "_ContentGrid\".*?</table>", RegexOptions.Singleline).Value);

                // edited twice: still one document, listed once; deleted, the tab still opens
                for (int i = 2; i <= 3; i++)
                {
                    page = Text(client.GetAsync(url).Result);
                    // Each round opens the document's editor through its select button and saves a
                    // new title; the save's answer is not checked.
                    string edit = Regex.Match(page, "name=\"([^\"]+SelectButton)\"").Groups[1].Value;
                    form = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, edit + ".x", "1", edit + ".y", "1"))).Result);
                    client.PostAsync(url, new FormUrlEncodedContent(Form(form, "titel", "Mietvertrag " + i, "datum", "01.02.2026", part + "$SaveButton", "x"))).Wait();
                }
                Assert.Equal(1, Number("SELECT COUNT(*) FROM CR_DOCUMENT WHERE fk_contact_id = @c", "@c", contact));
                page = Text(client.GetAsync(url).Result);
                // The newest title appears exactly once, so the document is listed once.
                Assert.Single(Regex.Matches(page, "Mietvertrag 3"));
                string delete = Regex.Match(page, "name=\"([^\"]+DeleteButton)\"").Groups[1].Value;
                string asked = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, delete + ".x", "1", delete + ".y", "1"))).Result);
                // Confirms on the page the delete click returned. The tab must still load
                // afterwards.
                client.PostAsync(url, new FormUrlEncodedContent(Form(asked, part + "$DeleteDeleteButton", "OK"))).Wait();
                Assert.Equal(0, Number("SELECT COUNT(*) FROM CR_DOCUMENT WHERE fk_contact_id = @c", "@c", contact));
                Assert.DoesNotContain("Mietvertrag", Text(client.GetAsync(url).Result));
            }
        }

        [Fact]
        public void MutationAcceptedKeepsTheContactsTopics()
        {
            // A unique surname lets its grid row be found.
            string surname = Unique("Mutiert");
            int contact = Register(2, surname, "2");
            string email = (string)Scalar("SELECT email FROM NL_CONTACT WHERE contact_id = @c", "@c", contact);
            using (var client = Admin())
            {
                // Topic 2 is ticked from the back end first, so the mutation has a topic to keep.
                PostBack(client, Address + "ContactCategories.aspx?ContactID=" + contact, "CatTopicID", "2", "Save", "Speichern");
                Assert.Equal(1, Number("SELECT checked FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @c AND fk_categories_topics_id = 2", "@c", contact));

                // the change request and its search address, as 036's Contact.CreateContactMutationRequest and its host write them
                int request = NewId("INSERT INTO _CUB_log_NL_CONTACT (fk_contact_id, version, modification_type, IsChangeRequest, firstname, surname, email, city, fk_language_id) " +
                    "VALUES (-44, 1, 'MutatedContactRequest_WithoutContact', 1, 'Kim', @s, @e, 'Spiez', 0)", "@s", surname, "@e", email);
                // The old address row refers to the log entry just inserted, by its returned id.
                Scalar("INSERT INTO CONT_Data_OldAddress (fk_CUB_log_NL_Contact_referenced, firstname, surname, email) VALUES (@r, 'Kim', @s, @e)",
                    "@r", request, "@s", surname, "@e", email);

                const string url = Address + "PendingContactMutations.aspx";
                string page = Text(client.GetAsync(url).Result);
                // Counts the Select$ links before the surname's first occurrence. Minus the row's
                // own link, that is its zero-based index.
                int row = Regex.Matches(Regex.Match(page, "id=\"GridViewContactMutationsToApprove\".*?</table>", RegexOptions.Singleline).Value
                    .Split(new[] { surname }, System.StringSplitOptions.None)[0], "Select\\$").Count - 1;
                page = Post(client, url, page, "__EVENTTARGET", "GridViewContactMutationsToApprove", "__EVENTARGUMENT", "Select$" + row);
                // Takes the first contact the search address grid found as the one to change.
                page = Post(client, url, page, "__EVENTTARGET", "searchAddress$PeopleGrid", "__EVENTARGUMENT", "Select$0");
                page = Post(client, url, page, "btnContinueWithTheNextStep", "x");
                // the contact's topic stands checked on the side of the contact as it is
                Assert.Equal(1, Regex.Matches(page, "name=\"CategoriesBefore\\$simpleRepeater\\$ctl\\d+\\$checkboxToUse\" checked=\"checked\"").Count);
                Assert.Contains("Die Änderung wurde übernommen.", Post(client, url, page, "btnAcceptCategories", "x"));
            }
            // The city from the request now stands on the contact, and topic 2 is still checked.
            Assert.Equal("Spiez", Scalar("SELECT city FROM NL_CONTACT WHERE contact_id = @c", "@c", contact));
            Assert.Equal(1, Number("SELECT checked FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = @c AND fk_categories_topics_id = 2", "@c", contact));
        }

        [Fact]
        public void ContactOverviewOpensByItsHashWithoutLogin()
        {
            // The stored procedure makes a public hash for contact 101 that is tied to no form.
            string hash = System.Convert.ToString(Scalar("EXEC udsp_CONT_Gen_PublicHash @ContactId = 101"));
            // An anonymous client, so the overview must open without a login.
            var client = Client();
            // a hash of no form (as each save gives one) opens the contact, but shows none of its fields
            string page = Text(client.GetAsync(Address + "ContactOverview.aspx?hash=" + hash).Result);
            // The hidden id shows the contact was found, while its surname stays absent.
            Assert.Contains("id=\"ucContactCategories_hidContactID\" type=\"hidden\" value=\"101\"", page);
            Assert.DoesNotContain("Kontaktova", page);
            var unknown = client.GetAsync(Address + "ContactOverview.aspx?hash=unknown").Result;
            Assert.Equal(HttpStatusCode.Found, unknown.StatusCode);
            Assert.Contains("login.aspx", unknown.Headers.Location.OriginalString);
        }

        [Fact]
        public void SurveyOverviewListsTheSurveysTheContactAnswered()
        {
            int contact = Register(1, "Befragt", "1");
            // The code is read so a survey can later be answered in the contact's name.
            string code = (string)Scalar("SELECT code FROM NL_CONTACT WHERE contact_id = @c", "@c", contact);
            string overview = Address + "activity.aspx?tb=5&ContactID=" + contact;
            using (var client = Admin())
            {
                Assert.DoesNotContain("Umfrage (19750/", Text(client.GetAsync(overview).Result));
                // an anonymous answer is no answer of hers
                string url = "SurveyPage.aspx?si=19750";
                // Answered with neither ci nor co, so the survey must not appear on the overview.
                Text(Client().PostAsync(url, new FormUrlEncodedContent(Form(Text(Client().GetAsync(url).Result), "Answer-19755", "19756",
                    "ctl00$ForwardButton", "", "NextStep", "1"))).Result);
                Assert.DoesNotContain("Umfrage (19750/", Text(client.GetAsync(overview).Result));

                // With the contact's id and code on the URL, the next answer is tied to the
                // contact.
                url += "&ci=" + contact + "&co=" + code;
                var visitor = Client();
                Text(visitor.PostAsync(url, new FormUrlEncodedContent(Form(Text(visitor.GetAsync(url).Result), "Answer-19755", "19756",
                    "ctl00$ForwardButton", "", "NextStep", "1"))).Result);
                // The answered survey is now listed on tab 5.
                Assert.Contains("Umfrage (19750/", Text(client.GetAsync(overview).Result));
                // the competitions tab lists no survey
                Assert.DoesNotContain("Umfrage (19750/", Text(client.GetAsync(overview.Replace("tb=5", "tb=4")).Result));
            }
        }
    }
}
