/*
 * Logs into the address tool and works its category, topic, master list, label, password, product
 * category and search screens through form posts. It then checks the rows each save writes. The
 * password test logs in its own client as back-end user 101. The queue test proposes changes from
 * an anonymous client on the public profile page. New entries get unique names so repeated runs do
 * not clash, and the approval flag added for form 2 is detached again in a finally block.
 */
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact, the back end's category, topic, label and profile screens under /ContentUpdate/tool/address/:
    /// a contact's topics (ContactCategories), the categories and topics admin, the address form's labels and a back-end
    /// user's own password (Carla, login carla / Carla2024, db/seed.sql 001).</summary>
    public class Part_001_Categories_Tests
    {
        const string Address = "ContentUpdate/tool/address/";

        static int Number(string sql, params object[] nameValues) { return System.Convert.ToInt32(Scalar(sql, nameValues)); }

        /// <summary>
        /// Fails on any status but 200 before reading the body. Tests that expect a redirect read
        /// the raw response instead.
        /// </summary>
        static string Text(HttpResponseMessage r) { Assert.Equal(HttpStatusCode.OK, r.StatusCode); return r.Content.ReadAsStringAsync().Result; }

        [Fact]
        public void ContactTopicsAreSavedAndNeedAContact()
        {
            using (var client = Admin())
            {
                // Ticks only topic 2 for contact 101, and the returned page must show that box
                // checked.
                string page = Text(PostBack(client, Address + "ContactCategories.aspx?ContactID=101", "CatTopicID", "2", "Save", "Speichern"));
                Assert.Contains("value=\"2\" name=\"CatTopicID\" Checked", page);
                Assert.Equal(1, Number("SELECT COUNT(*) FROM NL_CONTACT_CATEGORIES_TOPICS WHERE fk_contact_id = 101 AND fk_categories_topics_id = 2 AND checked = 1"));
                Assert.Equal(40, Number("SELECT MAX(fk_form_type_id) FROM NL_CATEGORIES_TOPICS_SUBSCRIBE WHERE fk_contact_id = 101 AND fk_categories_topics_id = 2"));

                // Without a ContactID the page still renders, but it has neither topic checkboxes
                // nor a save button.
                string none = Text(client.GetAsync(Address + "ContactCategories.aspx").Result);
                Assert.DoesNotContain("CatTopicID", none);
                Assert.DoesNotContain("name=\"Save\"", none);
            }
        }

        [Fact]
        public void CategoryIsMadeInTheAdminAndDeletingNothingIsRefused()
        {
            using (var client = Admin())
            {
                string name = Unique("Kat");
                // The query below also expects language 0 and type 1, which this post does not
                // send.
                string page = Text(PostBack(client, Address + "CategoriesAdmin.aspx", "txt_name", name, "ddl_status", "1", "ddl_ShowExpiration", "1", "butSave", ""));
                Assert.Contains("<td>" + name + "</td>", page);
                Assert.Equal(1, Number("SELECT COUNT(*) FROM NL_CATEGORIES WHERE categories = @n AND fk_language_id = 0 AND type = 1 AND status = 1 AND showexpiration = 1", "@n", name));

                // Delete and its confirmation are posted in turn, each on the page the previous
                // post returned. The refusal text and the unchanged count show the category stays.
                string refused = Text(client.PostAsync(Address + "CategoriesAdmin.aspx", new FormUrlEncodedContent(Form(page, "butDelete", ""))).Result);
                refused = Text(client.PostAsync(Address + "CategoriesAdmin.aspx", new FormUrlEncodedContent(Form(refused, "butYesDelete", ""))).Result);
                Assert.Contains("Der Eintrag konnte nicht gelöscht werden.", refused);
                Assert.Equal(1, Number("SELECT COUNT(*) FROM NL_CATEGORIES WHERE categories = @n", "@n", name));
            }
        }

        [Fact]
        public void TopicIsMadeInTheCategory()
        {
            using (var client = Admin())
            {
                const string url = Address + "TopicAdmin.aspx?Tab=1&Category=2&lang=0";
                string page = Text(client.GetAsync(url).Result);
                // The topic form sits in a control with a generated prefix, read from the name of
                // its txt_name field.
                string control = Regex.Match(page, "name=\"(\\w+)\\$txt_name\"").Groups[1].Value;
                string name = Unique("Thema");
                // placed after the category's seeded topics, whose order other tests' forms rely on
                page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, control + "$txt_name", name, control + "$ddl_status", "1",
                    control + "$txtPosition", "9", control + "$butSave", ""))).Result);
                Assert.Contains("<td>" + name + "</td>", page);
                // The topic must be linked to category 2 through NL_CATEGORIES_TOPICS with status
                // 1, not merely exist.
                Assert.Equal(1, Number("SELECT COUNT(*) FROM NL_TOPICS t INNER JOIN NL_CATEGORIES_TOPICS ct ON ct.fk_topics_id = t.topics_id " +
                    "WHERE t.topics = @n AND t.fk_language_id = 0 AND ct.status = 1 AND ct.fk_categories_id = 2", "@n", name));
            }
        }

        [Fact]
        public void MasterListEntryIsMadeAndAWrongNumberRefused()
        {
            using (var client = Admin())
            {
                string name = Unique("Beruf");
                string page = Text(PostBack(client, Address + "standard.aspx?Tab=0", "txt_name", name, "ddl_status", "1", "butSave", ""));
                Assert.Contains("<td>" + name + "</td>", page);
                Assert.Equal(1, Number("SELECT COUNT(*) FROM NL_JOB WHERE job = @n AND fk_language_id = 0 AND status = 1", "@n", name));

                // A non-numeric entry number makes the save store nothing. The page still answers
                // 200, but no job with the second name exists.
                Text(PostBack(client, Address + "standard.aspx?Tab=0", "txt_Nr", "x1", "txt_name", name + "2", "butSave", ""));
                Assert.Equal(0, Number("SELECT COUNT(*) FROM NL_JOB WHERE job = @n", "@n", name + "2"));
            }
        }

        [Fact]
        public void SupplementEntryIsDeleted()
        {
            using (var client = Admin())
            {
                const string url = Address + "standard.aspx?Tab=10";
                string name = Unique("Zusatz");
                Text(PostBack(client, url, "txt_name", name, "ddl_status", "1", "butSave", ""));
                int id = Number("SELECT supplement_id FROM NL_SUPPLEMENT1 WHERE supplement = @n AND fk_language_id = 0", "@n", name);
                // The id read from the table names the entry. The confirmation is then pressed on
                // the page this post returns.
                string asked = Text(PostBack(client, url, "txt_Nr", id.ToString(), "butDelete", ""));
                Text(client.PostAsync(url, new FormUrlEncodedContent(Form(asked, "butYesDelete", ""))).Result);
                Assert.Equal(0, Number("SELECT COUNT(*) FROM NL_SUPPLEMENT1 WHERE supplement = @n", "@n", name));
            }
        }

        [Fact]
        public void AddressFieldLabelIsChanged()
        {
            using (var client = Admin())
            {
                string page = Text(client.GetAsync(Address + "AddressLabelling.aspx").Result);
                // The field's generated name is found through its current value Firma, so that
                // seeded label must still be in place when this test runs.
                string field = Regex.Match(page, "value=\"Firma\" name=\"([^\"]+)\"").Groups[1].Value;
                page = Text(client.PostAsync(Address + "AddressLabelling.aspx", new FormUrlEncodedContent(Form(page, field, "Unternehmen",
                    "LabellingAddress1$butSave", ""))).Result);
                Assert.Contains("value=\"Unternehmen\" name=\"" + field + "\"", page);
                Assert.Equal("Unternehmen", Scalar("SELECT label_value FROM MASK_LABELLING WHERE label_key = 'Company' AND fk_language_id = 0"));
            }
        }

        [Fact]
        public void OwnPasswordIsChangedOnlyWhenBothMatch()
        {
            // Uses its own client and cookie container, so the posts below run in this login's
            // session rather than an admin's.
            var client = Client(false, new CookieContainer());
            string login = Text(client.GetAsync("ContentUpdate/tool/Login.aspx").Result);
            // A successful login answers with a redirect, so the status is checked here without
            // Text.
            Assert.Equal(HttpStatusCode.Found, client.PostAsync("ContentUpdate/tool/Login.aspx", new FormUrlEncodedContent(Form(login,
                "Login1$UserName", "carla", "Login1$Password", "Carla2024", "Login1$LoginButton", "Login"))).Result.StatusCode);
            const string url = Address + "ChangePassword.aspx";
            // The save button is an image, so the click is posted as x and y coordinates. The two
            // new passwords differ, and the stored one must stay unchanged.
            string page = Text(PostBack(client, url, "txbNewPassword", "Neu2025x", "txbConfirmNewPassword", "Neu2025y",
                "imbSavePassword.x", "1", "imbSavePassword.y", "1"));
            Assert.Contains("Die Passwörter stimmen nicht überein.", page);
            Assert.Equal("Carla2024", Scalar("SELECT password FROM CU_CONTACT WHERE contact_id = 101"));

            page = Text(PostBack(client, url, "txbNewPassword", "Neu2025x", "txbConfirmNewPassword", "Neu2025x",
                "imbSavePassword.x", "1", "imbSavePassword.y", "1"));
            Assert.Contains("Das neue Passwort wurde gespeichert.", page);
            Assert.Equal("Neu2025x", Scalar("SELECT password FROM CU_CONTACT WHERE contact_id = 101"));
        }

        [Fact]
        public void ProductCategoryIsAssignedAndRemoved()
        {
            using (var client = Admin())
            {
                // The contact's product category tab embeds the assignment page for contact 101
                // and language 0.
                Assert.Contains("AssignedContactProductCategories.aspx?cid=101&lang=0",
                    Text(client.GetAsync(Address + "ContactProductCategories.aspx?ContactID=101").Result));
                const string assigned = Address + "AssignedContactProductCategories.aspx?cid=101&lang=0";
                // Assigning and removing are plain GET requests with add or rem and the category
                // id. Each is checked in web_contact_Productcategory.
                Text(client.GetAsync(assigned + "&add=4").Result);
                Assert.Equal(1, Number("SELECT COUNT(*) FROM web_contact_Productcategory WHERE fk_contact_id = 101 AND fk_shopcategory_id = 4"));
                Text(client.GetAsync(assigned + "&rem=4").Result);
                Assert.Equal(0, Number("SELECT COUNT(*) FROM web_contact_Productcategory WHERE fk_contact_id = 101 AND fk_shopcategory_id = 4"));
            }
        }

        [Fact]
        public void ContactSearchFindsByCriteriaAndMakesACategoryOnlyWithAName()
        {
            using (var client = Admin())
            {
                const string url = Address + "ContactCategoriesSearch.aspx", p = "ContactCategoriesSearchControl1$";
                // Step one passes without a chosen category, and step two searches by surname.
                // Each post uses the page the previous one returned.
                string page = Text(PostBack(client, url, p + "ViewPart1NextButton", "weiter"));
                page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, p + "txbSurName", "Kontaktova", p + "ViewPart2NextButton", "weiter"))).Result);
                // The result grid is cut out by its id up to its first closing table tag, so the
                // email checks apply only to the found rows.
                string found = Regex.Match(page, "id=\"ContactCategoriesSearchControl1_PeopleGrid\".*?</table>", RegexOptions.Singleline).Value;
                Assert.Contains("carla.kontaktova@example.com", found);
                Assert.DoesNotContain("ben.beispiel", found);
                Assert.Contains(p + "CategoriesTextBox", page);

                // Step three without a name must create no topic in category 101.
                Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, p + "ViewPart3NextButton", "weiter"))).Result);
                Assert.Equal(0, Number("SELECT COUNT(*) FROM NL_CATEGORIES_TOPICS WHERE fk_categories_id = 101"));

                string name = Unique("Kontakte");
                // With a name, a topic is made in category 101 whose fk_search_id points to a
                // contact row carrying the searched surname.
                page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, p + "CategoriesTextBox", name, p + "ViewPart3NextButton", "weiter"))).Result);
                Assert.Equal(1, Number("SELECT COUNT(*) FROM NL_CATEGORIES_TOPICS ct INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id " +
                    "INNER JOIN NL_CONTACT s ON s.contact_id = ct.fk_search_id WHERE ct.fk_categories_id = 101 AND t.topics = @n AND s.surname = 'Kontaktova'", "@n", name));

                // Generate assigns the contacts found (Carla, not Ben, not the search contact); opened again, the criteria are
                // shown and saved with a status criterion (kept in the search contact's code), which the next Generate applies
                string topic = Scalar("SELECT ct.categories_topics_id FROM NL_CATEGORIES_TOPICS ct INNER JOIN NL_TOPICS t ON t.topics_id = ct.fk_topics_id WHERE t.topics = @n", "@n", name).ToString();
                // Joins the ids of checked members of the topic whose status id is below 99. With
                // none, the result is a database null, which the as string casts below turn into
                // null.
                string members = "SELECT GROUP_CONCAT(c.contact_id) FROM NL_CONTACT_CATEGORIES_TOPICS x INNER JOIN NL_CONTACT c ON c.contact_id = x.fk_contact_id " +
                    "WHERE x.fk_categories_topics_id = @t AND x.checked = 1 AND c.fk_contactstatus_id < 99";
                // Generate with 0 in the contact dropdown assigns the current search's results to
                // the topic.
                Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, p + "CategoryContactDropDown", "0", p + "GenerateButton", "x"))).Result);
                Assert.Equal("101", Scalar(members, "@t", topic) as string);
                // Status 10 runs first, then 3. The second round must find 10 preselected before
                // replacing it. Generate under 10 leaves no member, so the query gives null; under
                // 3 it gives contact 101 again.
                foreach (var status in new[] { "10", "3" })
                {
                    // Choosing the existing topic in step one reloads its stored criteria, so the
                    // surname field comes back filled.
                    page = Text(PostBack(client, url, p + "CategoriesRadioButtonList", topic, p + "ViewPart1NextButton", "weiter"));
                    Assert.Contains("value=\"Kontaktova\"", page);
                    if (status == "3") Assert.Contains("<option selected=\"selected\" value=\"10\">", page);
                    page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, p + "ddlContactStatus", status, p + "ViewPart2NextButton", "weiter"))).Result);
                    Assert.DoesNotContain(p + "CategoriesTextBox", page); // the new name's row is for a new category only
                    page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, p + "ViewPart3NextButton", "weiter"))).Result);
                    Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, p + "CategoryContactDropDown", "0", p + "GenerateButton", "x"))).Result);
                    Assert.Equal(status == "3" ? "101" : null, Scalar(members, "@t", topic) as string);
                }
            }
        }

        [Fact]
        public void PendingChangeFromTheProfileIsAcceptedAndTheNextDenied()
        {
            // the address form of form 2 asks for approval (its container's field UseChangeRequestApproval), as the CU editor sets it
            int field = NewObj("UseChangeRequestApproval", 5, Number("SELECT obj_id FROM OBJ WHERE objname = 'nl_address_B_2'"));
            // Same two-row flag: a LongText property value for the field, then a LONGTEXT row
            // holding 1 under its id.
            int value = NewId("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, [value]) VALUES (@o, 1, 0, 'LongText')", "@o", field);
            Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES (@v, '1')", "@v", value);
            try
            {
                using (var client = Admin())
                {
                    const string url = Address + "PendingContactChanges.aspx";
                    foreach (string city in new[] { "Interlaken", "Brienz" })
                    {
                        // Each city is proposed on the public profile of contact 101 with form 2.
                        // The answer is 200, yet the stored city stays unchanged.
                        var saved = PostBack(Client(), "nlpro.aspx?ci=101&co=c4rl4k0d3x&fi=2", "NLAddress1$txbCity", city, "NLAddress1$butSave", "Speichern");
                        Assert.Equal(HttpStatusCode.OK, saved.StatusCode);
                        Assert.NotEqual(city, Scalar("SELECT city FROM NL_CONTACT WHERE contact_id = 101"));

                        // Selects row 0 of the pending grid. The comparison must then show the
                        // proposed city.
                        string page = Text(PostBack(client, url, "__EVENTTARGET", "GridViewContactsWithPendingChanges", "__EVENTARGUMENT", "Select$0"));
                        Assert.Contains("value=\"" + city + "\" name=\"RepeaterComparisonValues$ctl00$TextBoxInComparisonValues\"", page);
                        // The first proposal is accepted and the second denied, and after each the
                        // queue is empty.
                        string button = city == "Interlaken" ? "btnContinueWithTheNextStep" : "btnDeny";
                        page = Text(client.PostAsync(url, new FormUrlEncodedContent(Form(page, button, ""))).Result);
                        Assert.Contains(city == "Interlaken" ? "Die Änderung wurde übernommen." : "Die Änderung wurde abgelehnt.", page);
                        Assert.Contains("Keine Änderungen zu prüfen.", page);
                    }
                    Assert.Equal("Interlaken", Scalar("SELECT city FROM NL_CONTACT WHERE contact_id = 101"));
                    // The newest log entry for the contact, by version, records the denial.
                    Assert.Equal("RevertedChangeRequest", Scalar("SELECT modification_type FROM _CUB_log_NL_CONTACT WHERE fk_contact_id = 101 ORDER BY version DESC LIMIT 1"));
                }
            }
            finally
            {
                // Detaches the approval field, so later tests see form 2 without approval.
                Scalar("DELETE FROM OBJ_RELATIONS WHERE child_obj_id = @o", "@o", field);
            }
        }
    }
}
