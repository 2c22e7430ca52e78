/*
 * Works the administrator's form, login, SMS and test-person screens through postbacks, checking
 * each effect with SQL. Two login tests create a login form and a contact login, then call the
 * public JSON login service directly for a success and a counted failure; a third seeds a locked
 * login row and checks when saving unlocks it. The remaining tests save a form's settings, field
 * flags and IP rule, assign topics to a newsletter, queue an SMS after a confirmation step, and
 * clear a test-recipient flag. Multi-step flows feed the fields of the page just returned into the
 * next post, so the WebForms state stays consistent.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact, part 2: the login forms (FormManagement, SecureAreaLogin), the form-admin tabs of a public
    /// form, the SMS queue and the test persons, driven as the administrator under /ContentUpdate/tool/address/.
    /// Seed (db/seed.sql, 001): contact 101 Carla; 102 Sami with a mobile number, subscribed to topic "Messen" (SMS).</summary>
    public class Part_001_Forms_Tests
    {
        const string Address = "ContentUpdate/tool/address/";

        static string Page(HttpClient client, string url) { return Html(client.GetAsync(url).Result); }

        static HttpResponseMessage Post(HttpClient client, string url, Dictionary<string, string> fields)
        {
            // Returns the raw response rather than the HTML, so each caller decides whether to
            // check the status or read the page.
            return client.PostAsync(url, new FormUrlEncodedContent(fields)).Result;
        }

        // 048's public login service, called as a page of the public site calls it
        static Dictionary<string, object> PublicLogin(string user, string password, int formDefId)
        {
            using (var client = Client())
            {
                // Uses a plain client rather than the administrator's. The JSON field names are
                // the ones the login service binds to.
                var request = new HttpRequestMessage(HttpMethod.Post, "PortalAdmin/tool/UserAccount.asmx/Login")
                {
                    Content = new StringContent(new JavaScriptSerializer().Serialize(new { username = user, password, formDefId, languageId = 0 }),
                        Encoding.UTF8, "application/json")
                };
                // The Referrer is set as it would be on a call from a public login page.
                request.Headers.Referrer = new Uri("http://127.0.0.1/login.aspx");
                var json = new JavaScriptSerializer();
                // ASP.NET script services wrap the return value in "d". Here that value is itself
                // a JSON string, so it is deserialized a second time.
                string d = (string)json.Deserialize<Dictionary<string, object>>(Html(client.SendAsync(request).Result))["d"];
                return json.Deserialize<Dictionary<string, object>>(d);
            }
        }

        [Fact]
        public void LoginFormGivenToAContactLetsHerLogInOnThePublicSite()
        {
            string name = Unique("Portal"), user = Unique("carla") + "@example.com";
            int form;
            using (var client = Admin())
            {
                // Creates the form with a password length of 6 to 30 and 5 allowed tries. The form
                // id is then looked up by its unique name, and the stored rule length is checked
                // to be 6.
                Assert.Equal(HttpStatusCode.OK, PostBack(client, Address + "FormManagement.aspx", "txtFormName", name,
                    "txtPasswordLengthInt", "6", "txtPasswordLengthMax", "30", "txtPasswordFailedTry", "5", "btnSave", "x").StatusCode);
                form = Convert.ToInt32(Scalar("SELECT fk_form_data_formdefinition_id FROM FORM_Data_FormDefinition_Lang WHERE FormName = @n", "@n", name));
                Assert.Equal(6L, Convert.ToInt64(Scalar("SELECT Length FROM FORM_Base_PasswordRule WHERE fk_FORM_Base_FormDefinition_id = @f", "@f", form)));

                // Gives contact 101 a login on the new form, with a matching password and its
                // confirmation.
                string logins = Html(PostBack(client, Address + "SecureAreaLogin.aspx?ContactID=101", "ddlForm", form.ToString(),
                    "txtUserName", user, "txtPassword", "Portal2024", "txtConfirmPassword", "Portal2024", "ddlStatus", "1", "btnSave", "x"));
                Assert.Contains(name, logins);
                Assert.Contains(user, logins);
            }
            Assert.Equal(101, PublicLogin(user, "Portal2024", form)["loginContactId"]);
            // The password differs only in the case of its first letter, so the login is refused
            // and exactly one failure is counted.
            var refused = PublicLogin(user, "portal2024", form);
            Assert.Equal(false, refused["result"]);
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT LoginFailed_Count FROM CONT_Data_ContactLogin WHERE Username = @u", "@u", user)));
        }

        [Fact]
        public void FormLoginLockedByFailedLoginsIsUnlockedUnlessThePasswordsDiffer()
        {
            // Deleting and then inserting leaves exactly one row for contact 101. Its
            // unsuccessful_logins is set to form 47's maximum, which makes the login locked.
            Scalar("DELETE FROM NL_CONTACT_LOGINFORM WHERE fk_contact_id = 101");
            Scalar("INSERT INTO NL_CONTACT_LOGINFORM (fk_contact_id, fk_form_id, unsuccessful_logins) " +
                "SELECT 101, form_id, MaxNumberUnsuccessfullyLogin FROM NL_FORM WHERE form_id = 47");
            using (var client = Admin())
            {
                const string url = Address + "SecureAreaLoginCuForm.aspx?ContactID=101";
                var f = Fields(Page(client, url));
                // ctl02 is the grid's first data row, after the header row.
                f["grdSecureLogin$ctl02$EditButton"] = "Bearbeiten";
                string edit = Html(Post(client, url, f));
                Assert.Matches("value=\"47\"[^>]*name=\"txtFormId\"", edit);
                // The locked login shows up as a checked chkDisable box.
                Assert.Contains("name=\"chkDisable\" checked=\"checked\"", edit);

                f = Fields(edit);
                // Browsers omit unchecked boxes from a post, so removing the key sends the box as
                // unchecked.
                f.Remove("chkDisable");
                f["txtPassword"] = "Neu2024a";
                f["txtConfirmPassword"] = "Neu2024b";
                f["btnSave"] = "Speichern";
                // With mismatched passwords, the compare message appears and nothing is saved, so
                // the failure count stays nonzero.
                Assert.Contains("spnComparePassword", Html(Post(client, url, f)));
                Assert.NotEqual(0L, Convert.ToInt64(Scalar("SELECT unsuccessful_logins FROM NL_CONTACT_LOGINFORM WHERE fk_contact_id = 101")));

                // With both password fields left empty, the save goes through and the count is
                // reset to 0.
                f["txtPassword"] = f["txtConfirmPassword"] = "";
                Post(client, url, f);
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT unsuccessful_logins FROM NL_CONTACT_LOGINFORM WHERE fk_contact_id = 101")));
            }
        }

        [Fact]
        public void FormTabsSaveSettingsFieldsAndIpRule()
        {
            using (var client = Admin())
            {
                const string q = "?form=2&obj_id=";
                Assert.Equal(HttpStatusCode.OK, PostBack(client, Address + "FormSettings.aspx" + q, "formSettings1$chkIPRestriction", "on",
                    "formSettings1$txtMaxNumberUnsuccessfullyLogin", "4", "formSettings1$butSave", "x").StatusCode);
                // The query matches only if the limit 4 and IPRestriction = 1 were saved together.
                Assert.Equal(4L, Convert.ToInt64(Scalar("SELECT MaxNumberUnsuccessfullyLogin FROM NL_FORM WHERE form_id = 2 AND IPRestriction = 1")));

                // the person panel's FirstName (row 2) no longer obligatory
                PostBack(client, Address + "FormFields.aspx" + q, "FieldsList2$dgdPerson$ctl02$ckbObligatory1", null, "FieldsList2$butSave", "x");
                // visible + 2 * obligatory encodes both flags. A result of 1 means visible but no
                // longer obligatory, whereas 3 would mean both.
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT visible + 2 * obligatory FROM NL_FORM_FORMFIELD WHERE fk_form_id = 2 AND fk_formfield_id = 2")));

                string ips = Html(PostBack(client, Address + "FormIPRestriction.aspx" + q, "FormIPRestriction1$txtIP", "127.0.0.1",
                    "FormIPRestriction1$txtValidFrom", "2024-01-01", "FormIPRestriction1$butSave", "x"));
                Assert.Contains("127.0.0.1", ips);
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM FORM_Base_FormIPRestriction WHERE fk_FORM_Base_Form_id = 2 AND Ip = '127.0.0.1' AND Hide = 0")));

                // the rule is edited from the grid ("Bearbeiten"), saved, then deleted (hidden)
                const string grid = Address + "FormIPRestriction.aspx" + q;
                Func<Dictionary<string, string>> edit = () =>
                {
                    string page = Html(client.GetAsync(grid).Result);
                    var f = Fields(page);
                    f["__EVENTTARGET"] = Regex.Match(page, "<td>127.0.0.1</td>.*?__doPostBack\\(&#39;([^&]+)&#39;", RegexOptions.Singleline).Groups[1].Value;
                    return Fields(Html(client.PostAsync(grid, new FormUrlEncodedContent(f)).Result));
                };
                var edited = edit();
                Assert.Equal("127.0.0.1", edited["FormIPRestriction1$txtIP"]);
                edited["FormIPRestriction1$txtIPTo"] = "127.0.0.9";
                edited["FormIPRestriction1$butSave"] = "x";
                Html(client.PostAsync(grid, new FormUrlEncodedContent(edited)).Result);
                // GROUP_CONCAT joins every matching row's IPTo, so a second rule for this IP would
                // produce a comma list and fail the test.
                Assert.Equal("127.0.0.9", Scalar("SELECT GROUP_CONCAT(IPTo) FROM FORM_Base_FormIPRestriction WHERE fk_FORM_Base_Form_id = 2 AND Ip = '127.0.0.1'"));
                edited = edit();
                // Deleting takes two steps. butDelete brings up a confirmation, and butYesDelete
                // on the returned page completes it.
                edited["FormIPRestriction1$butDelete"] = "x";
                edited = Fields(Html(client.PostAsync(grid, new FormUrlEncodedContent(edited)).Result));
                edited["FormIPRestriction1$butYesDelete"] = "x";
                Html(client.PostAsync(grid, new FormUrlEncodedContent(edited)).Result);
                // A deleted rule is hidden rather than removed, so the test counts only rules with
                // Hide = 0.
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM FORM_Base_FormIPRestriction WHERE fk_FORM_Base_Form_id = 2 AND Hide = 0")));
            }
        }

        [Fact]
        public void NewsletterCategoriesAreGivenToAPage()
        {
            using (var client = Admin())
            {
                // the topic "Seminare" (3) offered and preselected on a new newsletter, as 013's NewsletterCategories tab frames it
                int page = NewObj(Unique("Newsletter"), 23, 2);
                string url = Address + "objcategoriesadminform.aspx?type=1&obj_id=" + page;
                string form = Page(client, url);
                var f = Fields(form);
                f["save"] = "true";
                // a topic's box, found by its value (the topic id): other tests add categories and topics before it
                Func<string, string, string> box = (name, topic) =>
                    Regex.Match(form, "name=\"([^\"]*\\$" + name + ")\"(?: checked=\"checked\")? value=\"" + topic + "\"").Groups[1].Value;
                // The regex allows an optional checked attribute and returns the box's full name.
                // Setting that field to the topic id posts the box as checked.
                f[box("CatTopicID", "3")] = "3";
                f[box("CatTopicVisibleID", "3")] = "3";
                f[box("CatTopicVisibleID", "1")] = "1";
                f[box("CatTopicMandatory", "1")] = "1";
                Assert.Equal(HttpStatusCode.OK, Post(client, url, f).StatusCode);
                // Topic 3 was ticked through CatTopicID, so checked is 1.
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT checked FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @o AND fk_categories_topics_id = 3", "@o", page)));
                // Topic 1 was only made visible and mandatory, so checked = 0 and mandatory = 1,
                // giving 0 + 2 * 1 = 2.
                Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT checked + 2 * mandatory FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @o AND fk_categories_topics_id = 1", "@o", page)));

                // the form page of the same screen (FormCategories) shows them so
                Assert.Matches("CatTopicID\" checked=\"checked\" value=\"3\"", Page(client, Address + "FormCategories.aspx?form=1&type=1&obj_id=" + page));
            }
        }

        [Fact]
        public void SmsIsQueuedForTheTopicsSubscribersButNotWithoutText()
        {
            using (var client = Admin())
            {
                const string url = Address + "sendsms.aspx";
                string text = Unique("Messe ");
                // Ticks option 2 in the second category row with a unique text. The confirmation
                // step reports exactly one recipient.
                string asked = Html(PostBack(client, url, "catRepeater$ctl02$TopicList$0", "2", "smstext", text, "SendButton", "Senden"));
                Assert.Contains("Das SMS wird an 1 Empfänger versendet.", asked);
                // The delivery has status 0 while it waits for confirmation, and status 1 after
                // OK.
                int sms = Convert.ToInt32(Scalar("SELECT sms_id FROM SMS_Delivery WHERE text = @t AND status = 0", "@t", text));
                Assert.Equal("+41 79 555 01 02", Scalar("SELECT number FROM SMS_Delivery_Contact WHERE sms_id = @s AND contact_id = 102", "@s", sms));

                var f = Fields(asked);
                f["OKButton"] = "OK";
                Assert.Contains("Das SMS wurde im System gespeichert", Html(Post(client, url, f)));
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT status FROM SMS_Delivery WHERE sms_id = @s", "@s", sms)));

                // An empty text brings no confirmation, and the SMS_Delivery row count stays the
                // same.
                long before = Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SMS_Delivery"));
                Assert.DoesNotContain("Empfänger versendet", Html(PostBack(client, url, "catRepeater$ctl02$TopicList$0", "2", "smstext", "", "SendButton", "Senden")));
                Assert.Equal(before, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM SMS_Delivery")));
            }
        }

        [Fact]
        public void TestPersonIsMarkedInTheEditorAndRemovedFromTheList()
        {
            using (var client = Admin())
            {
                // Flags contact 102 as a test recipient, so it appears in the list below.
                PostBack(client, "ContentUpdate/tool/address/address.aspx?ContactID=102", "AddressControl1$ckbTestRecipient", "on", "AddressControl1$butSave", "");
                const string url = Address + "RecipientTestPerson.aspx";
                string list = Page(client, url);
                Assert.Contains("Simser", list);
                // Captures the control prefix of the grid row whose id cell is 102. The [^\n]*?
                // part keeps the match within one line of HTML.
                string target = Regex.Match(list, "(Testpersonen1\\$TestRecipientGrid\\$ctl\\d+)\\$EditButton[^\\n]*?<td>102</td><td>Simser").Groups[1].Value;
                var f = Fields(list);
                f["__EVENTTARGET"] = target + "$EditButton";
                var editing = Fields(Html(Post(client, url, f)));
                // The row is opened for editing and then updated with its fields unchanged. The
                // assertion shows that this update clears the contact's test_recipient flag.
                editing["__EVENTTARGET"] = target + "$UpdateButton";
                Post(client, url, editing);
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT test_recipient FROM NL_CONTACT WHERE contact_id = 102")));
            }
        }
    }
}
