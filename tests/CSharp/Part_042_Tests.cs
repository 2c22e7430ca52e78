/*
 * Drives the MapSearch pages over HTTP the way a browser would: each test fetches a page, replays
 * its input fields with a few changes as a form post, and checks the rendered HTML along with rows
 * of FILIALE_ADRESSE read directly through Scalar. Form scrapes the inputs, Post sends them and
 * Count queries the table. Because Form copies every named input, hidden ones included, each
 * postback must be built from the page returned just before, which is why the tests chain page =
 * Html(Post(...)) step by step. Rows the tests need are inserted straight into the database. The
 * JSON and workflow tests read the generated script files from the run folder named by CU_RUN,
 * which defaults to "run".
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text.RegularExpressions;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>042 MapSearch on the public site (/MapSearch/): the branch addresses kept on Default.aspx (save, pick
    /// in the grid, update, delete, search, build the map's JSON file), the delete by branch type on
    /// ConfirmDelete.aspx, and the coordinates of a town that SendCoordinates.aspx answers.</summary>
    public class Part_042_Tests
    {
        /// <summary>
        /// This is a relative address, so it resolves against the client's base address; every
        /// Default.aspx request and postback in this class goes here.
        /// </summary>
        const string Page = "MapSearch/Default.aspx";

        /// <summary>what a browser posts back from the page: its inputs (checked boxes only, no buttons), with changes
        /// (a value of null unchecks a box)</summary>
        static Dictionary<string, string> Form(string page, params string[] changes)
        {
            // Fields are keyed by input name, so a later input with the same name overwrites an
            // earlier one. Only <input> tags are read, so select and textarea values never reach
            // the post.
            var fields = new Dictionary<string, string>();
            foreach (Match m in Regex.Matches(page, "<input([^>]*)>"))
            {
                // Attributes are found only in double quotes. An input whose name can't be read
                // this way is skipped. An unmatched value becomes "", and an unmatched type is "",
                // which is treated like a text box.
                var name = Regex.Match(m.Groups[1].Value, "name=\"([^\"]+)\"");
                var value = Regex.Match(m.Groups[1].Value, "value=\"([^\"]*)\"");
                string type = Regex.Match(m.Groups[1].Value, "type=\"([^\"]+)\"").Groups[1].Value;
                // Submit, image and file inputs are dropped so that only the button named in
                // changes counts as clicked. A checkbox is kept when its tag text contains
                // "checked" anywhere, e.g. <input type="checkbox" name="CheckBoxKat0"
                // checked="checked">.
                if (!name.Success || type == "submit" || type == "image" || type == "file" || (type == "checkbox" && !m.Value.Contains("checked"))) continue;
                // A kept checkbox posts "on" whatever its value attribute says. Other values are
                // HTML-decoded because the page encodes them, e.g. value="A &amp; B" posts A & B.
                fields[name.Groups[1].Value] = type == "checkbox" ? "on" : WebUtility.HtmlDecode(value.Groups[1].Value);
            }
            // Changes are name/value pairs, and a lone trailing name is ignored because the loop
            // stops before Length - 1. A null value removes the field, which is how a checked box
            // gets unchecked, e.g. "CheckBoxKat0", null.
            for (int i = 0; i < changes.Length - 1; i += 2)
                if (changes[i + 1] == null) fields.Remove(changes[i]); else fields[changes[i]] = changes[i + 1];
            return fields;
        }

        static HttpResponseMessage Post(HttpClient client, string url, string page, params string[] changes)
        {
            // Blocks on .Result and returns the response unread, so callers can check status and
            // redirect headers as well as the body via Html.
            return client.PostAsync(url, new FormUrlEncodedContent(Form(page, changes))).Result;
        }

        static long Count(string where, params object[] nameValues)
        {
            // The where text is pasted into the SQL as is, so literals such as 'Bern' go into the
            // text and only the name/value pairs are bound. The count becomes a long so it
            // compares equal to 1L or 0L.
            return Convert.ToInt64(Scalar("SELECT COUNT(*) FROM FILIALE_ADRESSE WHERE " + where, nameValues));
        }

        [Fact]
        public void AddressIsSavedPickedInTheGridUpdatedAndDeleted()
        {
            // The name is posted in the form, then used to find the saved row and to filter the
            // grid.
            string name = Unique("Filiale ");
            using (var client = Site.Client())
            {
                string page = Html(client.GetAsync(Page).Result);
                // Only CheckBoxKat2 is added here, yet the ID query expects types 0 and 2 set and
                // type 1 clear. So the fresh page must already have CheckBoxKat0 checked and
                // CheckBoxKat1 unchecked, and Form keeps that default.
                page = Html(Post(client, Page, page, "NameTextBox", name, "StrasseTextBox", "Bahnhofplatz 1", "PlzTextBox", "3011",
                    "OrtTextBox", "Bern", "LaengenGradTextBox", "7.4391", "BreitenGradTextBox", "46.9488", "CheckBoxKat2", "on",
                    "MapSearchSpeichernButton", "Speichern"));
                Assert.Contains("Daten wurden gesichert.", page);
                // Every posted field is matched in the row, with the coordinates as exact
                // decimals, so the save must store 7.4391 unchanged.
                long id = Convert.ToInt64(Scalar("SELECT ID_Adresse FROM FILIALE_ADRESSE WHERE Name = @n AND Plz = 3011 AND Ort = 'Bern' " +
                    "AND Laengengrad = 7.4391 AND fk_FilialeType0 = 1 AND fk_FilialeType1 = 0 AND fk_FilialeType2 = 1", "@n", name));

                // the grid lists it with the names of its branch types; its link picks it into the form
                page = Html(Post(client, Page, page, "NameTextBox", name, "NameSuchenImageButton.x", "1", "NameSuchenImageButton.y", "1"));
                // The grid joins the names of the set branch types, each followed by ", ",
                // including the last.
                Assert.Contains("Filiale, Bancomat, ", page);
                // The row link appears as __doPostBack('AddressGridView$...') with its quotes
                // encoded as &#39;. The capture stops at the next &, the encoded closing quote.
                // The first match is the row of the searched name.
                string link = Regex.Match(page, "__doPostBack\\(&#39;(AddressGridView\\$[^&]+)&#39;").Groups[1].Value;
                // Replays that link as the browser script would: __EVENTTARGET names the grid
                // control, __EVENTARGUMENT stays empty, and the page answers by loading the
                // address into the form.
                page = Html(Post(client, Page, page, "__EVENTTARGET", link, "__EVENTARGUMENT", ""));
                // Picking an entry switches the form to edit mode: the street is filled in and the
                // update button is rendered.
                Assert.Contains("value=\"Bahnhofplatz 1\"", page);
                Assert.Contains("MapSearchUpdateButton", page);

                // CheckBoxKat0 is unchecked by leaving it out of the post. The count below checks
                // the new town and that type 0 fell to 0 while type 2 stayed 1.
                page = Html(Post(client, Page, page, "OrtTextBox", "Bern-Bümpliz", "CheckBoxKat0", null, "MapSearchUpdateButton", "Aktualisieren"));
                Assert.Contains("Daten wurden aktualisiert.", page);
                Assert.Equal(1L, Count("ID_Adresse = @i AND Ort = 'Bern-Bümpliz' AND fk_FilialeType0 = 0 AND fk_FilialeType2 = 1", "@i", id));

                // The delete button acts on the entry picked in the form, so the same link is
                // clicked again first.
                page = Html(Post(client, Page, page, "__EVENTTARGET", link, "__EVENTARGUMENT", ""));
                page = Html(Post(client, Page, page, "MapSearchDeletEntryButton", "Eintrag löschen"));
                Assert.Contains("Eintrag wurde gelöscht.", page);
                // A count of 0 for the id shows the row itself is gone.
                Assert.Equal(0L, Count("ID_Adresse = @i", "@i", id));
            }
        }

        [Fact]
        public void AfterDeletingAPickedEntryTheFormOffersSaveAgain()
        {
            string name = Unique("Kiosk ");
            // The row has only Name and type 0 set; Scalar's result is not used.
            Scalar("INSERT INTO FILIALE_ADRESSE (Name, fk_FilialeType0) VALUES (@n, 1)", "@n", name);
            using (var client = Site.Client())
            {
                string page = Html(client.GetAsync(Page).Result);
                // An image button reports its click as name.x and name.y coordinates, so posting
                // those two fields makes the page run the name search.
                page = Html(Post(client, Page, page, "NameTextBox", name, "NameSuchenImageButton.x", "1", "NameSuchenImageButton.y", "1"));
                string link = Regex.Match(page, "__doPostBack\\(&#39;(AddressGridView\\$[^&]+)&#39;").Groups[1].Value;
                page = Html(Post(client, Page, page, "__EVENTTARGET", link, "__EVENTARGUMENT", ""));
                page = Html(Post(client, Page, page, "MapSearchDeletEntryButton", "Eintrag löschen"));
                Assert.Equal(0L, Count("Name = @n", "@n", name));
                // Matching name="..." checks for the button's input tag rather than any text that
                // mentions it; after the delete the form is back in save mode.
                Assert.Contains("name=\"MapSearchSpeichernButton\"", page);
                Assert.DoesNotContain("MapSearchUpdateButton", page);
            }
        }

        [Fact]
        public void EmptyFormSavesNothingAndSearchFiltersTheGrid()
        {
            string name = Unique("Agentur ");
            Scalar("INSERT INTO FILIALE_ADRESSE (Name, Plz, Ort, fk_FilialeType1) VALUES (@n, 8001, 'Zürich', 1)", "@n", name);
            using (var client = Site.Client())
            {
                string page = Html(client.GetAsync(Page).Result);
                // Counting every row (1 = 1) before and after makes any insert by the empty save
                // visible. CheckBoxKat0 is unchecked too, so no field at all is filled.
                long before = Count("1 = 1");
                page = Html(Post(client, Page, page, "CheckBoxKat0", null, "MapSearchSpeichernButton", "Speichern"));
                Assert.Equal(before, Count("1 = 1"));

                page = Html(Post(client, Page, page, "NameTextBox", name, "NameSuchenImageButton.x", "1", "NameSuchenImageButton.y", "1"));
                Assert.Contains(name, page);
                // NameTextBox is blanked so only the town filter applies; an unknown town must
                // drop the inserted Zürich row from the grid.
                page = Html(Post(client, Page, page, "NameTextBox", "", "OrtTextBox", "Nirgendwo", "OrtSuchenImageButton.x", "1", "OrtSuchenImageButton.y", "1"));
                Assert.DoesNotContain(name, page);
            }
        }

        [Fact]
        public void BuildJsonWritesEveryAddressIntoTheMapsScriptFile()
        {
            string name = Unique("Beratung ");
            // The street holds double quotes so the script's escaping can be checked, and type 3
            // is the only branch type set.
            Scalar("INSERT INTO FILIALE_ADRESSE (Name, Strasse, Plz, Ort, Laengengrad, Breitengrad, fk_FilialeType3) VALUES (@n, 'Hauptgasse \"5\"', 4001, 'Basel', 7.5886, 47.5596, 1)", "@n", name);
            using (var client = Site.Client())
            {
                string page = Html(client.GetAsync(Page).Result);
                page = Html(Post(client, Page, page, "MapSearchBuildXMLButton", "JSON erstellen"));
                Assert.Contains("Builded JSON.", page);
            }
            // The file is read from disk after the client is disposed:
            // <run>/sites/root/MapSearch/filialen.js.
            string live = File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "root", "MapSearch", "filialen.js"));
            Assert.StartsWith("var fil = new Array();", live);
            // The entry's array index is not known in advance, so it is taken from its Name line
            // and reused to find the other fields of the same entry.
            var entry = Regex.Match(live, "fil\\[(\\d+)\\]\\[\"Name\"\\] = \"" + name + "\";");
            Assert.True(entry.Success);
            string i = entry.Groups[1].Value;
            Assert.Contains("fil[" + i + "][\"Laenge\"] = 7.5886;", live);
            // Quotes inside values are written as the HTML entity &quot;, not as backslash
            // escapes, which keeps the script string literal closed.
            Assert.Contains("fil[" + i + "][\"Strasse\"] = \"Hauptgasse &quot;5&quot;\";", live);
            // FilialeTyp lists six flags in type order 0 to 5; only position 3 is 1, matching
            // fk_FilialeType3 = 1.
            Assert.Contains("fil[" + i + "][\"FilialeTyp\"] = \"0,0,0,1,0,0\";", live);
        }

        [Fact]
        public void WorkflowTaskMapSearchJsonBuildsTheFileWhenTheSchedulerRunsIt()
        {
            // a page whose hourly workflow runs Start, MapSearchJSON (into the CU application's tool folder) and End
            string name = Unique("Partner ");
            Scalar("INSERT INTO FILIALE_ADRESSE (Name, Plz, Ort, fk_FilialeType4) VALUES (@n, 1201, 'Genève', 1)", "@n", name);
            int obj = NewId("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('wf042', 3, 'wf042')");
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status) VALUES (3, @o, 1, 1)", "@o", obj);
            // The current row count is appended to keep names distinct across runs, e.g.
            // 'MapSearch042' || 7 gives MapSearch0427.
            int wf = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES ('MapSearch042' || (SELECT COUNT(*) FROM WORKFLOW), 1, 1)");
            // Tasks are inserted from the last step backwards (End, JSON, Start) because each
            // connector0 holds the id of the next task, which exists only once that task is
            // inserted; End's connector0 is 0.
            int end = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 99, 3, 'End', 0)", "@w", wf);
            string file = Unique("filialen") + ".js";
            int json = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0, Param1value, Param2value) " +
                "SELECT @w, task_id, 2, 'JSON', @n, 'tool/neu_' || @f, 'tool/' || @f FROM TASK WHERE taskname = 'MapSearchJSON'", "@w", wf, "@n", end, "@f", file);
            int start = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 0, 1, 'Start', @n)", "@w", wf, "@n", json);
            // nexttaskid points at Start, so the workflow begins there for this object; active and
            // Executable are both 1.
            Scalar("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, nexttaskid, Executable) VALUES (@o, @w, 1, -1, 0, 1, @s, 1)",
                "@o", obj, "@w", wf, "@s", start);

            // The container carries the login cookie into the scheduler request.
            var cookies = new CookieContainer();
            using (var client = Site.Client(false, cookies))
            {
                const string Login = "ContentUpdate/tool/Login.aspx";
                Post(client, Login, Html(client.GetAsync(Login).Result), "Login1$UserName", "admin", "Login1$Password", "admin", "Login1$LoginButton", "Login");
                // The scheduler page lists each object it handled as "objid:<id> ". The trailing
                // space keeps, say, objid:12 from matching objid:123.
                Assert.Contains("objid:" + obj + " ", Html(client.GetAsync("ContentUpdate/tool/Scheduler.aspx?hourly=1").Result));
            }
            // The output lands under the CU application's tool folder, where Param2value points,
            // not under the public site.
            string live = File.ReadAllText(Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "ContentUpdate", "tool", file));
            Assert.Contains("[\"Name\"] = \"" + name + "\";", live);
            // Position 4 of the flags is set, matching fk_FilialeType4 = 1 of the inserted row.
            Assert.Contains("[\"FilialeTyp\"] = \"0,0,0,0,1,0\";", live);
        }

        [Fact]
        public void DeleteByBranchTypeAsksTwiceAndKeepsAddressesOfOtherTypes()
        {
            string only = Unique("Service "), both = Unique("Service ");
            // One row has only type 5 and the other has types 4 and 5, so deleting type 5 must
            // remove the first row but only clear a flag on the second.
            Scalar("INSERT INTO FILIALE_ADRESSE (Name, fk_FilialeType5) VALUES (@n, 1)", "@n", only);
            Scalar("INSERT INTO FILIALE_ADRESSE (Name, fk_FilialeType4, fk_FilialeType5) VALUES (@n, 1, 1)", "@n", both);
            const string Confirm = "MapSearch/ConfirmDelete.aspx";
            using (var client = Site.Client())
            {
                // The freshly loaded page offers only the first delete button.
                string page = Html(client.GetAsync(Confirm).Result);
                Assert.DoesNotContain("ButtonDeleteFinal", page);
                // The first delete only asks again: the final button appears and the row is still
                // there.
                page = Html(Post(client, Confirm, page, "CheckBoxKat5", "on", "ButtonDelete", "Löschen"));
                Assert.Contains("ButtonDeleteFinal", page);
                Assert.Equal(1L, Count("Name = @n", "@n", only));

                // The type box is posted again with the final button so the second step works on
                // the same type.
                var done = Post(client, Confirm, page, "CheckBoxKat5", "on", "ButtonDeleteFinal", "Endgültig löschen");
                // The 302 is read from the response itself, so this client does not follow the
                // redirect; success is signalled by redirecting to Default.aspx?status=deleteAll.
                Assert.Equal(HttpStatusCode.Found, done.StatusCode);
                Assert.EndsWith("Default.aspx?status=deleteAll", done.Headers.Location.OriginalString);
            }
            Assert.Equal(0L, Count("Name = @n", "@n", only));
            // The row with both types survives, with fk_FilialeType4 still 1 and fk_FilialeType5
            // reset to 0.
            Assert.Equal(1L, Count("Name = @n AND fk_FilialeType4 = 1 AND fk_FilialeType5 = 0", "@n", both));
        }

        [Fact]
        public void CoordinatesOfATownAndNoneOfAnUnknownOne()
        {
            using (var client = Site.Client())
            {
                // Answers are compared as whole strings, so the number format counts: 46.948
                // carries no trailing zero. A town can be asked for by ort, in any case, or by
                // plz.
                Assert.Equal("{'coords':[{'l':'7.4474','b':'46.948'}]}", Html(client.GetAsync("MapSearch/SendCoordinates.aspx?ort=bern").Result));
                Assert.Equal("{'coords':[{'l':'8.5417','b':'47.3769'}]}", Html(client.GetAsync("MapSearch/SendCoordinates.aspx?plz=8001").Result));
                // With both given and the town unknown, the answer is an empty array, not the
                // match for the postal code alone.
                Assert.Equal("{'coords':[]}", Html(client.GetAsync("MapSearch/SendCoordinates.aspx?ort=Nirgendwo&plz=3000").Result));
            }
        }
    }
}
