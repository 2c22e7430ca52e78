using System;
using System.Collections.Generic;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact: a selection basis (SelectionFieldDefinition with SelectionBasisControl, the list SelectionDefinition),
    /// a newsletter's categories and criteria (ObjCategories with NewsletterCategories and NewsletterDefinitionSelection), the
    /// contact's Info and newsletter tabs and a form's mandatory categories, as the administrator under /ContentUpdate/tool/address/.
    /// Seed (db/seed.sql, 001, 036): the address fields Vorname, Firma, PLZ, Ort; Anna (German) reads Produkte, Ben (English) Messen.</summary>
    public class Part_001_Selections_Tests
    {
        const string Address = "ContentUpdate/tool/address/";
        const string NewDefinition = Address + "SelectionFieldDefinition.aspx?lang=0&definitionID=0&isAdminMode=0";

        // one criterion as the newsletter's selection script posts it: a base64 JSON row, "status":"new" for a new one
        static string Criterion(int newsletter, int definition, string field, string text, string number = "null")
        {
            string json = "{\"nl_OBJ_SelectionDefinition_id\":\"null\",\"fk_obj_id_Newsletter\":\"" + newsletter + "\",\"fk_NL_SELECTION_DEFINITION_id\":\"" +
                definition + "\",\"Position_Id\":\"1\",\"Hide\":\"0\",\"ConditionInPanel\":\"0\",\"ConditionOutPanel\":\"0\",\"fk_categories_id\":\"null\"," +
                "\"fk_categories_topics_id\":\"null\",\"fk_CUB_sys_ConditionField_id\":\"" + field + "\",\"fk_CUB_sys_ConditionFunction_id\":\"1\"," +
                "\"fk_obj_id_NewsletterOutbox\":\"null\",\"fk_obj_id_NewsletterTemplate\":\"null\",\"Panel_Id\":\"1\",\"Panel_Id_Parent\":\"0\"," +
                "\"searchValue_number\":\"" + number + "\",\"searchValue_Text\":\"" + text + "\",\"searchValue_Date\":\"null\",\"Selectionfield_type\":\"1\"," +
                "\"fk_newsletter_id\":\"null\",\"fk_obj_link_id\":\"null\",\"status\":\"new\"}";
            return Convert.ToBase64String(Encoding.UTF8.GetBytes(json)) + "##";
        }

        [Fact]
        public void SelectionWithCriteriaPicksTheRightContacts()
        {
            string name = Unique("Sel");
            using (var client = Admin())
            {
                // a selection basis offering the first address field (Vorname), the topic Produkte (1|1) and the seeded outbox
                // Postausgang's (19900) template Vorlage (19902, in its folder Vorlagen); a blank name is refused
                string basis = Html(client.GetAsync(NewDefinition).Result), template = Regex.Match(basis, "name=\"([^\"]+)\"[^>]*value=\"19900\\|19902\"[^>]*> <span[^>]*>Vorlage<").Groups[1].Value;
                Part_001_Tests.CallsAreDefined(client, NewDefinition, basis);
                Assert.Equal(HttpStatusCode.OK, PostBack(client, NewDefinition, "AddressControl1$txtDefinitionName", " ", "AddressControl1$btnSave", "x").StatusCode);
                var saved = PostBack(client, NewDefinition, "AddressControl1$txtDefinitionName", name, "AddressControl1$chkStatus", "on", template, "19900|19902",
                    "AddressControl1$repAddressField$ctl00$chkField", "on", "AddressControl1$repCategories$ctl01$chkId", "on", "AddressControl1$btnSave", "x");
                Assert.Equal(HttpStatusCode.Found, saved.StatusCode);
                int definition = Convert.ToInt32(Scalar("SELECT fk_nl_selection_definition_id FROM NL_SELECTION_DEFINITION_NAME WHERE definition_name = @n", "@n", name));
                Assert.Equal(3L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_SELECTION_DEFINITION_DETAIL WHERE fk_nl_selection_definition_id = @d AND status = 1 " +
                    "AND (selectionfield_type = 1 AND fk_CUB_sys_ConditionField_id = 1 OR selectionfield_type = 2 AND fk_categories_topics_id = 1 " +
                    "OR selectionfield_type = 3 AND fk_newsletterTemplate_id = 19902)", "@d", definition)));
                // reopened, the template and its outbox (all its templates) are ticked
                basis = Html(client.GetAsync(Address + "SelectionFieldDefinition.aspx?Lang=0&isAdminMode=0&definitionID=" + definition).Result);
                Assert.Matches("value=\"19900\\|0\" checked=\"checked\"[^>]*> <span[^>]*>Postausgang<", basis);
                Assert.Matches("value=\"19900\\|19902\" checked=\"checked\"[^>]*> <span[^>]*>Vorlage<", basis);
                Assert.Contains(name, Html(client.GetAsync(Address + "SelectionDefinition.aspx?lang=0").Result));

                // a German and English newsletter on that basis, offering the topics Produkte and Messen
                int newsletter = NewObj(Unique("Newsletter"), 23, 2);
                Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0), (@o, 3)", "@o", newsletter);
                SetProperty(newsletter, "SelectDefReference", definition.ToString());
                string admin = Address + "objcategoriesadminform.aspx?type=1&obj_id=" + newsletter, url = "ContentUpdate/tool/Address/ObjCategories.aspx?obj_id=" + newsletter;
                var f = Fields(Html(client.GetAsync(admin).Result));
                f["save"] = "true";
                f["catcontrol1$Category$ctl00$TopicGrid$ctl01$CatTopicVisibleID"] = "1";
                f["catcontrol1$Category$ctl01$TopicGrid$ctl01$CatTopicVisibleID"] = "2";
                Assert.Equal(HttpStatusCode.OK, client.PostAsync(admin, new FormUrlEncodedContent(f)).Result.StatusCode);

                // the criterion's dialog (a new one in group 1): "Vorname ist gleich Anna" handed back to the script; no value is refused
                string dialog = Address + "SelectionCriteria.aspx?isnew=true&values=0|0|null|null|null|null|" + definition + "|" + newsletter +
                    "|null|null|0|null|1|0|1|null||null|1|null|null|";
                Assert.DoesNotContain("values.searchValue_Text", Html(PostBack(client, dialog, "txtAddressValue", "", "btnSave", "x")));
                string back = Html(PostBack(client, dialog, "txtAddressValue", "Anna", "btnSave", "x"));
                Assert.Contains("values.fk_CUB_sys_ConditionField_id= \"1\"; \nvalues.fk_CUB_sys_ConditionFunction_id= \"1\"", back);
                Assert.Contains("values.searchValue_Text= \"Anna\"", back);
                // with the type Newsletter (chosen as a browser posts it, without the input button Cancel) it lists the outbox and,
                // for it, the template the basis offers
                string letter = Html(PostBack(client, dialog, "ddlCriteriaType", "3", "btnCancel", null));
                Assert.Matches("name=\"ddlNewsletterOutbox\"[^>]*>\\s*<option selected=\"selected\" value=\"19900\">Postausgang</option>\\s*</select>", letter);
                Assert.Matches("name=\"ddlNewsletterTemplate\"[^>]*>\\s*<option[^>]*value=\"0\"></option>\\s*<option value=\"19902\">Vorlage</option>\\s*</select>", letter);
                // the template's sent newsletter (19690, made from Vorlage; its delivery 19001 went to Anna), named by its last delivery's
                // date and time, and the fields Erhalten and Geöffnet with "ist gleich"; "Erhalten ist gleich 1" goes back to the script
                Func<string, string, string[], string> choose = (at, form, changes) => { var post = Form(form, changes); post.Remove("btnCancel");
                    return Html(client.PostAsync(at, new FormUrlEncodedContent(post)).Result); };
                letter = choose(dialog, letter, new[] { "ddlNewsletterTemplate", "19902", "__EVENTTARGET", "ddlNewsletterTemplate" });
                Assert.Matches("name=\"ddlNewsletter\"[^>]*>\\s*<option selected=\"selected\" value=\"0\"></option>\\s*<option value=\"19690\">\\d\\d\\.\\d\\d\\.\\d{4} \\d\\d:\\d\\d newsletter</option>", letter);
                letter = choose(dialog, letter, new[] { "ddlNewsletter", "19690", "__EVENTTARGET", "ddlNewsletter" });
                Assert.Matches("name=\"ddlNewsletterField\"[^>]*>\\s*<option selected=\"selected\" value=\"5\\|2\\|Bit\\|\">Erhalten</option>\\s*<option value=\"6\\|3\\|Bit\\|\">Ge&#246;ffnet</option>", letter);
                Assert.Matches("name=\"ddlNewsletterCondition\"[^>]*>\\s*<option[^>]*value=\"1\">ist gleich</option>\\s*</select>", letter);
                back = choose(dialog, letter, new[] { "txtNewsletterValue", "1", "btnSave", "x" });
                Assert.Contains("values.fk_CUB_sys_ConditionField_id= \"5\"; \nvalues.fk_CUB_sys_ConditionFunction_id= \"1\"", back);
                Assert.Contains("values.searchValue_number= 1; ", back);
                Assert.Contains("values.Selectionfield_type= \"3\"; \nvalues.fk_newsletter_id= \"19690\"", back);
                // as the script posts it: those values, "new"
                string received = Convert.ToBase64String(Encoding.UTF8.GetBytes("{" + string.Join(",", Regex.Matches(back, "values\\.(\\w+)= (.*?); \n")
                    .Cast<Match>().Select(m => "\"" + m.Groups[1].Value + "\":" + m.Groups[2].Value)) + ",\"status\":\"new\"}")) + "##";
                // both topics chosen with that criterion, and one with no field, which is not saved
                Assert.Equal(HttpStatusCode.OK, PostBack(client, url, "save", "true", "CatTopicID", "1,2",
                    "newsletterDefinition$criteriaValues", Criterion(newsletter, definition, "1", "Anna") + Criterion(newsletter, definition, "null", ""), "SaveButton", "x").StatusCode);
                Assert.Equal("Anna", Scalar("SELECT searchValue_Text FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @o AND Hide = 0 " +
                    "AND fk_CUB_sys_ConditionField_id = 1 AND fk_NL_SELECTION_DEFINITION_id = @d", "@o", newsletter, "@d", definition));
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @o", "@o", newsletter)));
                // a criterion whose number SQL does not take (a decimal comma) is not saved, and the save says so; Anna stays
                Assert.Equal(HttpStatusCode.InternalServerError, PostBack(client, url, "save", "true", "CatTopicID", "1,2", "newsletterDefinition$criteriaValues",
                    Criterion(newsletter, definition, "1", "Anna") + Criterion(newsletter, definition, "1", "", "1,5"), "SaveButton", "x").StatusCode);
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @o AND Hide = 0 " +
                    "AND searchValue_Text = 'Anna'", "@o", newsletter)));
                Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_OBJ_CATEGORIES_TOPICS WHERE fk_obj_id = @o AND checked = 1 " +
                    "AND fk_categories_topics_id IN (1, 2)", "@o", newsletter)));
                string page = Html(client.GetAsync(url).Result);
                // the numbers of recipients: the German and the English subscribers of Produkte or Messen called Anna (the seed's Anna
                // and those other tests register), not Ben (Messen) nor the other German subscribers
                foreach (var lang in new[] { "DEU", "ENG" })
                {
                    long annas = Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_CONTACT c WHERE c.firstname = 'Anna' AND c.fk_language_id = @l AND EXISTS (SELECT 1 " +
                        "FROM NL_CONTACT_CATEGORIES_TOPICS t WHERE t.fk_contact_id = c.contact_id AND t.checked = 1 AND t.fk_categories_topics_id IN (1, 2))", "@l", lang == "DEU" ? 0 : 3));
                    Assert.Matches("\\(" + lang + "\\)</span> <span class='number'>&nbsp;" + annas + "&nbsp;", page);
                }
                Assert.Matches("\\(DEU\\)</span> <span class='number'>&nbsp;[1-9]", page);
                Assert.Contains("\"searchValue_Text\":\"Anna\"", page);

                // the Newsletter criterion instead: the subscribers who received newsletter 19690, Anna in German, not Erich and
                // Sami (German) nor Ben (English)
                Assert.Equal(HttpStatusCode.OK, PostBack(client, url, "save", "true", "CatTopicID", "1,2", "newsletterDefinition$criteriaValues", received,
                    "SaveButton", "x").StatusCode);
                page = Html(client.GetAsync(url).Result);
                foreach (var lang in new[] { "DEU", "ENG" })
                {
                    long readers = Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_CONTACT c WHERE c.fk_language_id = @l AND EXISTS (SELECT 1 FROM NL_CONTACT_CATEGORIES_TOPICS t " +
                        "WHERE t.fk_contact_id = c.contact_id AND t.checked = 1 AND t.fk_categories_topics_id IN (1, 2)) AND EXISTS (SELECT 1 FROM NL_DELIVERY_CONTACT r " +
                        "INNER JOIN NL_DELIVERY d ON d.delivery_id = r.fk_delivery_id WHERE r.fk_contact_id = c.contact_id AND d.newsletter_id = 19690)", "@l", lang == "DEU" ? 0 : 3));
                    Assert.Matches("\\(" + lang + "\\)</span> <span class='number'>&nbsp;" + readers + "&nbsp;", page);
                }
                Assert.Matches("\\(DEU\\)</span> <span class='number'>&nbsp;[1-9]", page);
                // shown again, and opened again with the newsletter, field and value chosen, it saves again
                // (the dialog's values as the script passes them: the row's, its texts in base64, here empty)
                var row = Regex.Matches(Regex.Match(page, "\\{[^}]*\"Selectionfield_type\":\"3\"[^}]*\\}").Value, "\"(\\w+)\":\"([^\"]*)\"").Cast<Match>()
                    .ToDictionary(m => m.Groups[1].Value, m => m.Groups[2].Value);
                string reopen = Address + "SelectionCriteria.aspx?sid=0&values=" + string.Join("|", new[] { "ConditionInPanel", "ConditionOutPanel", "fk_categories_id",
                    "fk_categories_topics_id", "fk_CUB_sys_ConditionField_id", "fk_CUB_sys_ConditionFunction_id", "fk_NL_SELECTION_DEFINITION_id", "fk_obj_id_Newsletter",
                    "fk_obj_id_NewsletterOutbox", "fk_obj_id_NewsletterTemplate", "Hide", "nl_OBJ_SelectionDefinition_id", "Panel_Id", "Panel_Id_Parent", "Position_Id",
                    "searchValue_number", "searchValue_Text", "searchValue_Date", "Selectionfield_type", "fk_newsletter_id", "fk_obj_link_id", "fk_obj_link_name" }
                    .Select(n => n == "searchValue_Text" || n == "fk_obj_link_name" ? "" : row[n]));
                string again = Html(client.GetAsync(reopen).Result);
                Assert.Matches("name=\"ddlNewsletter\"[^>]*>\\s*<option value=\"0\"></option>\\s*<option selected=\"selected\" value=\"19690\">", again);
                Assert.Matches("<option selected=\"selected\" value=\"5\\|2\\|Bit\\|\">Erhalten</option>", again);
                Assert.Contains("value=\"1\" name=\"txtNewsletterValue\"", again);
                Assert.Contains("values.searchValue_number= 1; ", choose(reopen, again, new[] { "btnSave", "x" }));
                // deleted (the script posts no criterion): no criterion is left
                Assert.Equal(HttpStatusCode.OK, PostBack(client, url, "save", "true", "CatTopicID", "1,2", "newsletterDefinition$criteriaValues", "", "SaveButton", "x").StatusCode);
                Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @o AND Hide = 0", "@o", newsletter)));
                Assert.DoesNotContain("\"Selectionfield_type\":\"3\"", Html(client.GetAsync(url).Result));
            }
        }

        // the Info page after the "new" image button of its part (ctl01 activities, ctl02 offers) is pressed
        static Dictionary<string, string> New(HttpClient client, string url, string part)
        {
            var f = Fields(Html(client.GetAsync(url).Result));
            f[part + "$NewImageButton.x"] = "1";
            f[part + "$NewImageButton.y"] = "1";
            return Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
        }

        [Fact]
        public void ActivityAndOfferEnteredOnTheInfoTabShowThereWithOrdersAndTopics()
        {
            // the seeded CU page "ContactInfo" (10171): activities and offers left, orders and topics right; Carla (101) has order 101
            string url = Address + "Info.aspx?ContactID=101&page_ID=10171", notice = Unique("Anruf "), offer = Unique("Angebot ");
            using (var client = Admin())
            {
                var f = New(client, url, "ctl01");
                f["ctl01$ActivityGrid$ctl02$NoticeTextBox"] = notice;
                f["ctl01$ActivityGrid$ctl02$ActivityTypeDropDown"] = "1";
                f["ctl01$ActivityGrid$ctl02$UpdateButton"] = "Speichern";
                Assert.Contains("<td>" + notice + "</td>", Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT fk_activitytype_id FROM CR_ACTIVITY WHERE notice = @n AND fk_contact_id = 101", "@n", notice)));

                f = New(client, url, "ctl02");
                f["ctl02$NoticeTextBox"] = offer;
                f["ctl02$Expenses1TextBox"] = "900";
                f["ctl02$SaveButton"] = "Speichern";
                Assert.Equal(HttpStatusCode.OK, client.PostAsync(url, new FormUrlEncodedContent(f)).Result.StatusCode);
                Assert.Equal(900L, Convert.ToInt64(Scalar("SELECT licencefee FROM CR_OFFER WHERE notice = @n AND fk_contact_id = 101", "@n", offer)));

                string info = Html(client.GetAsync(url).Result);
                Assert.Contains("<td>" + notice + "</td>", info);
                Assert.Contains(offer, info);
                Assert.Contains("id=\"ctl03_OrderGrid\"", info);
                Assert.Contains("<td>101</td>", info);
                // another contact's Info tab shows neither
                Assert.DoesNotContain(notice, Html(client.GetAsync(Address + "Info.aspx?ContactID=1&page_ID=10171").Result));
            }
            // for a user whose language is English the activity's links and, after its Edit, the edit row's buttons read so
            Scalar("UPDATE [user] SET fk_language_id = 3 WHERE username = 'admin'");
            try
            {
                using (var client = Admin())
                {
                    string page = Html(client.GetAsync(url).Result);
                    Assert.Matches(">Edit</a>\\s*<a [^>]*>Delete</a>", page);
                    var f = Fields(page);
                    f["__EVENTTARGET"] = "ctl01$ActivityGrid$ctl02$EditButton";
                    string editing = Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result);
                    Assert.Contains("value=\"Save\"", editing);
                    Assert.Contains("value=\"Cancel\"", editing);
                }
            }
            finally { Scalar("UPDATE [user] SET fk_language_id = 0 WHERE username = 'admin'"); }
        }

        [Fact]
        public void NewsletterTabListsTheDeliveriesSentToTheContactByType()
        {
            // a newsletter delivery sent to Carla (101) and opened (the send task's and the tracking's rows)
            string title = Unique("Herbst ");
            int newsletter = NewObj(Unique("Newsletter"), 23, 2);
            int delivery = NewId("INSERT INTO NL_DELIVERY (newsletterdelivery_id, newsletter_id, fk_language_id, obj_type, Titel) VALUES (@o, @o, 0, 23, @t)",
                "@o", newsletter, "@t", title);
            Scalar("INSERT INTO NL_DELIVERY_CONTACT (fk_delivery_id, fk_contact_id, status) VALUES (@d, 101, 1); " +
                "INSERT INTO NL_DELIVERY_OPEN (fk_newsletterdelivery_id, fk_contact_id) VALUES (@o, 101)", "@d", delivery, "@o", newsletter);
            string url = Address + "activity.aspx?ContactID=101&tb=3";
            using (var client = Admin())
            {
                Assert.Contains(">" + title + "</span>", Html(PostBack(client, url, "NewsletterOverview1$ddl_type", "1", "__EVENTTARGET", "NewsletterOverview1$ddl_type")));
                Assert.DoesNotContain(title, Html(PostBack(client, url, "NewsletterOverview1$ddl_type", "0", "__EVENTTARGET", "NewsletterOverview1$ddl_type")));
            }
        }

        [Fact]
        public void MandatoryCategoriesOfAFormAreListed()
        {
            // topic "Seminare" (3) made mandatory on form 2 when its fields 2 and 3 are filled; the list names it
            Scalar("INSERT INTO NL_CATEGORIES_MANDATORY_FORMFIELD (fk_categories_topics_id, fk_form_id, formfield_ids) VALUES (3, 2, '2,3')");
            using (var client = Admin())
            {
                const string url = Address + "FormCategoriesMandatory.aspx?form=2", c = "ucCategoriesMandatory$";
                Assert.Contains("Seminare", Html(client.GetAsync(url).Result));

                // a rule for "Produkte" (1): field ids not separated by single commas are refused; saved, then edited and saved again
                Assert.Contains("Formularfeld-IDs mit Komma", Html(PostBack(client, url, c + "drpCategoriesTopics", "1", c + "txtFromIDs", "3,,4", c + "btnSave", "x")));
                string page = Html(PostBack(client, url, c + "drpCategoriesTopics", "1", c + "txtFromIDs", "2,3", c + "btnSave", "x"));
                var f = Fields(page);
                string edit = Regex.Match(page, "<td>Produkte</td>.*?name=\"([^\"]+imgUpdate)\"", RegexOptions.Singleline).Groups[1].Value;
                f[edit + ".x"] = f[edit + ".y"] = "1";
                f = Fields(Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
                Assert.Equal("2,3", f[c + "txtFromIDs"]);
                f[c + "txtFromIDs"] = "2,3,4";
                f[c + "btnSave"] = "x";
                Assert.Contains("gespeichert", Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result));
                Assert.Equal("2,3,4", Scalar("SELECT GROUP_CONCAT(formfield_ids) FROM NL_CATEGORIES_MANDATORY_FORMFIELD WHERE fk_form_id = 2 AND fk_categories_topics_id = 1"));
            }
        }
    }
}
