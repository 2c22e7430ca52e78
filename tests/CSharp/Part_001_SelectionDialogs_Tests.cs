using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Text;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>001 Contact, part 2 of the selections: a newsletter's criteria entered through the script of
    /// NewsletterDefinitionSelection (on ObjCategories) and its dialogs SelectionGroup and SelectionCriteria, run by Jint
    /// with the little of a browser they use; a form's field positions as ChangePosition's script posts them; the
    /// contact's Info tab. Seed (db/seed.sql, 001): the address field Vorname (1), topic Produkte (1).</summary>
    public class Part_001_SelectionDialogs_Tests
    {
        const string Address = "ContentUpdate/tool/address/";

        // the page's scripts that contain marker, as a browser window runs them: document (elements by id, their value,
        // innerHTML, checked), window (load, open), btoa/atob
        static Jint.Engine Browser(string html, string marker)
        {
            var engine = new Jint.Engine();
            var latin1 = Encoding.GetEncoding(28591);
            engine.SetValue("btoa", new Func<string, string>(s => Convert.ToBase64String(latin1.GetBytes(s))));
            engine.SetValue("atob", new Func<string, string>(s => latin1.GetString(Convert.FromBase64String(s))));
            engine.Execute("var els = {}, opened = [], onload = [];" +
                "var document = { getElementById: function (id) { return els[id] || (els[id] = { value: '', innerHTML: '' }); } };" +
                "var window = { addEventListener: function (t, f) { onload.push(f); }, open: function (u) { opened.push(u); } };");
            foreach (var s in Scripts(html).Where(s => s.Contains(marker))) engine.Execute(s);
            engine.Execute("onload.forEach(function (f) { f(); })");
            return engine;
        }

        static IEnumerable<string> Scripts(string html)
        {
            return Regex.Matches(html, "<script type=\"text/javascript\">(.*?)</script>", RegexOptions.Singleline).Cast<Match>().Select(m => m.Groups[1].Value);
        }

        // a dialog that the page's script opened, run in its own window whose opener is the page's
        static void Dialog(Jint.Engine page, string url, string html, string action)
        {
            string ids = string.Join(",", Regex.Matches(html, "<input[^>]*>").Cast<Match>().Where(m => m.Value.Contains("checked"))
                .Select(m => "'" + Regex.Match(m.Value, "id=\"([^\"]*)\"").Groups[1].Value + "'"));
            string rendered = string.Join(",", Regex.Matches(html, "id=\"([^\"]*)\"").Cast<Match>().Select(m => "'" + m.Groups[1].Value + "'"));
            page.Execute("(function (window, document, location) {" + string.Join("\n", Scripts(html).Where(s => !s.Contains("theForm"))) + "\n" + action + "})(" +
                "{ opener: { def: def }, close: function () {} }, { getElementById: function (id) { return [" + rendered + "].indexOf(id) < 0 ? null : " +
                "{ checked: [" + ids + "].indexOf(id) >= 0 }; } }, { search: '" + url.Substring(url.IndexOf('?')).Replace("'", "\\'") + "' });");
        }

        static string Opened(Jint.Engine page)
        {
            return Address + page.Evaluate("opened.pop()").ToString().Replace("../address/", "");
        }

        [Fact]
        public void CriterionEnteredThroughTheScriptAndItsDialogsIsSaved()
        {
            using (var client = Admin())
            {
                string basis = Unique("Sel");
                PostBack(client, Address + "SelectionFieldDefinition.aspx?lang=0&definitionID=0&isAdminMode=0", "AddressControl1$txtDefinitionName", basis,
                    "AddressControl1$chkStatus", "on", "AddressControl1$repAddressField$ctl00$chkField", "on", "AddressControl1$btnSave", "x");
                int newsletter = NewObj(Unique("Newsletter"), 23, 2);
                Scalar("INSERT INTO OBJ_LANGUAGE (obj_id, language_id) VALUES (@o, 0); INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked) " +
                    "VALUES (@o, 1, 1)", "@o", newsletter);
                SetProperty(newsletter, "SelectDefReference", Convert.ToString(Scalar("SELECT fk_nl_selection_definition_id FROM NL_SELECTION_DEFINITION_NAME " +
                    "WHERE definition_name = @n", "@n", basis)));
                string url = "ContentUpdate/tool/Address/ObjCategories.aspx?obj_id=" + newsletter, html = Html(client.GetAsync(url).Result);
                var page = Browser(html, "currentData");
                Assert.Contains("Neue Gruppe", page.Evaluate("els.criteriaList.innerHTML").ToString());

                // a new group, "und" within it
                page.Execute("def.group(-1)");
                string dialog = Opened(page);
                Dialog(page, dialog, Html(client.GetAsync(dialog).Result), "Save_Callback();");
                Assert.Contains("Gruppe 1</a> (und)", page.Evaluate("els.criteriaList.innerHTML").ToString());

                // a new criterion in it: without a value the dialog hands nothing back, "Vorname ist gleich Anna" it does
                page.Execute("def.criterion(-1, 0)");
                dialog = Opened(page);
                Dialog(page, dialog, Html(PostBack(client, dialog, "txtAddressValue", "", "btnSave", "x")), "");
                Assert.Equal("", page.Evaluate("els.newsletterDefinition_criteriaValues.value").ToString());
                Dialog(page, dialog, Html(PostBack(client, dialog, "txtAddressValue", "Anna", "btnSave", "x")), "");
                Assert.Contains("Vorname ist gleich Anna", page.Evaluate("els.criteriaList.innerHTML").ToString());

                var f = Fields(html);
                f["CatTopicID"] = "1";
                f["newsletterDefinition$criteriaValues"] = page.Evaluate("els.newsletterDefinition_criteriaValues.value").ToString();
                f["SaveButton"] = "Speichern";
                Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result);
                Assert.Equal("Anna 1 0", Scalar("SELECT searchValue_Text || ' ' || Panel_Id || ' ' || ConditionInPanel FROM NL_OBJ_SelectionDefinition " +
                    "WHERE fk_obj_id_Newsletter = @o AND Hide = 0 AND fk_CUB_sys_ConditionField_id = 1", "@o", newsletter));
                // the saved criterion is listed again, and a save without change keeps it
                page = Browser(Html(client.GetAsync(url).Result), "currentData");
                Assert.Contains("Vorname ist gleich Anna", page.Evaluate("els.criteriaList.innerHTML").ToString());
                f["newsletterDefinition$criteriaValues"] = page.Evaluate("els.newsletterDefinition_criteriaValues.value").ToString();
                Html(client.PostAsync(url, new FormUrlEncodedContent(f)).Result);
                Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM NL_OBJ_SelectionDefinition WHERE fk_obj_id_Newsletter = @o AND Hide = 0", "@o", newsletter)));
            }
        }

        [Fact]
        public void FieldPositionsPostedByChangePositionAreSaved()
        {
            // a new form's fields 2 and 3 in the person panel (1); field 3 dragged to the end of the contact panel (3)
            int form = NewId("INSERT INTO NL_FORM (formName, status) VALUES ('Positionen', 1)");
            Scalar("INSERT INTO NL_FORM_FORMFIELD (fk_form_id, fk_formfield_id, visible, panel, panelposition) VALUES (@f, 2, 1, 1, 1), (@f, 3, 1, 1, 2), (@f, 4, 1, 3, 1)", "@f", form);
            string url = Address + "ChangePosition.aspx?form=" + form + "&obj_id=" + form;
            using (var client = Admin())
            {
                string page = Html(PostBack(client, url, "inputChanges", "2_1//4_3-3_1/", "savePositions", "x"));
                Assert.Matches("id=\"sortable3\"[^>]*> <li[^>]*id=\"4_3\">[^<]*</li> <li[^>]*id=\"3_3\">", page);
            }
            Assert.Equal("1:1 3:2 3:1", Scalar("SELECT group_concat(panel || ':' || panelposition, ' ') FROM (SELECT * FROM NL_FORM_FORMFIELD " +
                "WHERE fk_form_id = @f ORDER BY fk_formfield_id)", "@f", form));
        }

        [Fact]
        public void InfoTabOpensTheContactInfoPage()
        {
            using (var client = Admin())
            {
                string link = Regex.Match(Html(client.GetAsync(Address + "address.aspx?ContactID=101").Result), "Info\\.aspx\\?[^\"']*").Value;
                Assert.Equal("Info.aspx?ContactID=101&amp;page_ID=10171", link);
                Assert.Contains("id=\"ctl03_OrderGrid\"", Html(client.GetAsync(Address + link.Replace("&amp;", "&")).Result));
                // a new contact has no Info tab
                Assert.DoesNotContain("Info.aspx", Html(client.GetAsync(Address + "address.aspx").Result));
            }
        }
    }
}
