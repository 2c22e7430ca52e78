/*
 * Drives the ContentProperty web application over HTTP and checks its answers against the rendered
 * pages and the rows left in the database. Three private helpers build every request under the
 * ContentProperty prefix. Get returns the body as text, Post sends form fields and parses a JSON
 * reply into a dictionary, and PostForm sends form fields and returns the raw HTML. NewPage
 * inserts a fresh page linked under object 3, so the tests that edit properties work on a page of
 * their own.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>029 Renmenex.ContentProperty.Web (with its library 002) over HTTP at /ContentProperty: a new base content
    /// (Content/InsertBaseContent), the user access exchange with the intranet (Data/ImportObjUserAccess and
    /// Data/GetUserAccess) and the searching helper (SearchingHelper/GetUrlContent), on the database at CU_DSN.</summary>
    public class Part_029_Tests
    {
        /// <summary>
        /// Blocks on the async call with Result, and disposes the client once the body has been
        /// read, so no client is shared between requests.
        /// </summary>
        static string Get(string path)
        {
            using (var client = Site.Client())
                return client.GetStringAsync("ContentProperty/" + path).Result;
        }

        /// <summary>
        /// nameValues is read as alternating name and value, so "a","1","b","2" becomes the fields
        /// a=1 and b=2. The reply must be a JSON object. Its values keep their JSON types (true
        /// stays a bool), which the Assert.Equal(true, ...) checks rely on.
        /// </summary>
        static Dictionary<string, object> Post(string path, params string[] nameValues)
        {
            var form = new List<KeyValuePair<string, string>>();
            for (int i = 0; i < nameValues.Length; i += 2) form.Add(new KeyValuePair<string, string>(nameValues[i], nameValues[i + 1]));
            using (var client = Site.Client())
            {
                var response = client.PostAsync("ContentProperty/" + path, new FormUrlEncodedContent(form)).Result;
                return new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(response.Content.ReadAsStringAsync().Result);
            }
        }

        /// <summary>
        /// Pairs names and values as Post does, but returns the body unparsed, for actions that
        /// answer with HTML.
        /// </summary>
        static string PostForm(string path, params string[] nameValues)
        {
            var form = new List<KeyValuePair<string, string>>();
            for (int i = 0; i < nameValues.Length; i += 2) form.Add(new KeyValuePair<string, string>(nameValues[i], nameValues[i + 1]));
            using (var client = Site.Client())
                return client.PostAsync("ContentProperty/" + path, new FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result;
        }

        /// <summary>A new page (class 3) under the seed's start page, the list it stands in.</summary>
        static int NewPage()
        {
            // The insert and last_insert_rowid run as one batch, so the id read back is this
            // row's. Convert.ToInt32 narrows the scalar to the int used in URLs and parameters.
            int id = Convert.ToInt32(Scalar("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('page029', 3, 'page029'); SELECT last_insert_rowid()"));
            // Makes object 3 the parent. Without this row the page would not show in object 3's
            // content list or publish list, which the save test checks.
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @o, 1, 1, 1)", "@o", id);
            return id;
        }

        [Fact]
        public void Editor_ShowsThePropertySetOfThePage_InTheLanguage()
        {
            int page = NewPage();
            // Languages 3 and 0 render the same editor with different headings. The hidden ObjId
            // field must echo the page id so that a later save targets this page.
            string english = Get("Home/Index?propertyBasicId=1&objId=" + page + "&languageId=3&classId=3");
            Assert.Contains("<h1>Content properties</h1>", english);
            Assert.Contains("name=\"ObjId\" value=\"" + page + "\"", english);
            Assert.Contains("<h1>Inhaltseigenschaften</h1>", Get("Home/Index?propertyBasicId=1&objId=" + page + "&languageId=0&classId=3"));
        }

        [Fact]
        public void Editor_SavedPropertiesAreShownAgain_AndListedInThePublishListOfTheParent()
        {
            int page = NewPage();
            // The same command is posted before and after saving, so any difference in the
            // rendered fields comes from the saved values.
            string[] command = { "PropertyBasicId", "1", "ClientId", "0", "ObjWebId", "2", "ObjId", page.ToString(), "ClassId", "3", "LanguageId", "0", "IsSelectionDefinition", "false" };
            string before = PostForm("Home/LoadStructures", command);
            Assert.Contains("<legend>Inhalt</legend>", before);
            // On a fresh page the first field renders with an empty value, which shows there are
            // no stored properties yet.
            Assert.Contains("name=\"Fields[0].StringValue\" value=\"\"", before);

            // Fields are bound by index. Each Fields[n] carries its key, its type and a value
            // under the member matching that type: StringValue for the textbox, DateTimeValue for
            // the date.
            var saved = Post("Content/SaveProperties", "ClientId", "0", "ObjWebId", "2", "ObjId", page.ToString(), "ObjPageId", page.ToString(),
                "ClassId", "3", "LanguageId", "0", "Fields[0].FieldKey", "CoFi_ContentName", "Fields[0].FieldType", "Textbox", "Fields[0].StringValue", "Jahresbericht",
                "Fields[1].FieldKey", "CoFi_DateContent", "Fields[1].FieldType", "Date", "Fields[1].DateTimeValue", "2026-11-30");
            Assert.Equal(true, saved["IsSuccess"]);

            string after = PostForm("Home/LoadStructures", command);
            Assert.Contains("name=\"Fields[0].StringValue\" value=\"Jahresbericht\"", after);
            Assert.Contains("name=\"Fields[1].DateTimeValue\" value=\"2026-11-30\"", after);
            // Saving must also write a publish row that links parent list 3 to this page for
            // language 0, with the content name as its title.
            Assert.Equal("Jahresbericht", Scalar("SELECT Title FROM UNDA_Data_Publish_ListPage WHERE fk_UNDA_Data_Obj_id_List = 3 AND fk_UNDA_Data_Obj_id_Page = @p AND fk_CORE_Code_Language_id = 0", "@p", page));

            // the content list (the start page) shows it with its date; in English it has no entry
            string list = Get("PageContentList/Index?Id=3&webId=2&langId=0&caption=Berichte");
            Assert.Contains("<caption>Berichte</caption>", list);
            // Matched as a regex: id, title, an empty cell, optional whitespace, then the date in
            // day.month.year form; each dot in the pattern matches any character.
            Assert.Matches("<td>" + page + "</td><td>Jahresbericht</td><td></td>\\s*<td>30.11.2026</td>", list);
            // Only language 0 was saved, so the same list in language 3 must not show the page.
            Assert.DoesNotContain("<td>" + page + "</td>", Get("PageContentList/Index?Id=3&webId=2&langId=3&caption=Reports"));
        }

        [Fact]
        public void InsertBaseContent_AddsAnOriginWithItsNameAndHistory()
        {
            // The random suffix keeps the name unique, so the lookup by GroupName finds only the
            // row this run created.
            string name = "Origin " + Guid.NewGuid().ToString("N").Substring(0, 8);
            var result = Post("Content/InsertBaseContent", "FieldKey", "CoFi_ContentOrigin", "ClientId", "0", "ObjWebId", "2",
                "ObjPageId", "3", "Name", name, "LanguageId", "3");

            Assert.Equal(true, result["IsSuccess"]);
            object id = Scalar("SELECT fk_UNDA_Base_ContentOrigin_id FROM UNDA_Base_ContentOrigin_Lang WHERE GroupName = @n AND fk_CORE_Code_Language_id = 3", "@n", name);
            Assert.NotNull(id);
            // the value a property field stores: the id and the kind of content
            Assert.Equal(id + ":0", result["SingleValue"]);
            // The origin must belong to the web sent as ObjWebId 2. Convert.ToInt64 makes the
            // comparison with 2L independent of the numeric type the scalar comes back as.
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT fk_UNDA_Data_Obj_id_Web FROM UNDA_Base_ContentOrigin WHERE UNDA_Base_ContentOrigin_id = @id", "@id", id)));
            // Only requires at least one history entry for page 3, so entries from earlier runs
            // also satisfy it.
            Assert.True(Convert.ToInt32(Scalar("SELECT COUNT(*) FROM UNDA_Data_HistoryLog WHERE fk_UNDA_Data_Obj_id_Page = 3")) > 0);
        }

        [Fact]
        public void InsertBaseContent_OfAFieldWithoutBaseContent_Fails()
        {
            // CoFi_ContentName is a plain text field with no base list to add to, and no web or
            // page is sent.
            var result = Post("Content/InsertBaseContent", "FieldKey", "CoFi_ContentName", "ClientId", "0", "Name", "no list");

            Assert.Equal(false, result["IsSuccess"]);
            // Only the word failure has to appear in the message.
            Assert.Contains("failure", (string)result["Message"]);
        }

        [Fact]
        public void UserAccess_ImportedFromTheIntranet_IsExportedAgain_OneRowPerContactAndObject()
        {
            // A random id from 700000 to 799999 keeps this run's access rows apart from those of
            // other runs.
            int obj = 700000 + new Random().Next(100000);
            // The row is left open after Confirmed, so the two imports differ only in that flag:
            // false first, then true.
            string row = "{\"fk_CORE_Base_Client_id\":0,\"fk_CONT_Data_Contact_id\":5,\"fk_UNDA_Data_Obj_id\":" + obj + ",\"View\":true,\"Confirmed\":";
            Assert.Equal(true, Post("Data/ImportObjUserAccess", "data", "{\"ObjUserAccess\":[" + row + "false}]}")["IsSuccess"]);
            // A second import of the same contact and object must update the row, not add one. The
            // export below expects a single row with Confirmed true.
            Assert.Equal(true, Post("Data/ImportObjUserAccess", "data", "{\"ObjUserAccess\":[" + row + "true}]}")["IsSuccess"]);

            var exported = new JavaScriptSerializer().Deserialize<Dictionary<string, List<Dictionary<string, object>>>>(
                Get("Data/GetUserAccess?clientId=0&objIds=" + obj + ",x"))["ObjUserAccess"];
            Assert.Single(exported);
            // JavaScriptSerializer yields an int for this JSON number, so it equals the literal 5.
            Assert.Equal(5, exported[0]["fk_CONT_Data_Contact_id"]);
            Assert.Equal(true, exported[0]["View"]);
            Assert.Equal(true, exported[0]["Confirmed"]);
        }

        [Fact]
        public void UserAccess_ImportWithoutData_Fails()
        {
            // No name/value pairs are passed, so the form is empty and the data field is absent.
            var result = Post("Data/ImportObjUserAccess");

            Assert.Equal(false, result["IsSuccess"]);
            Assert.Equal("Empty data", result["Message"]);
        }

        [Fact]
        public void SearchingHelper_GivesTitleAndTextOfAPage_AndNothingForAnUnreachableOne()
        {
            // The target URL is escaped as a whole, so its own query string reaches the action as
            // one parameter. With removeHtmlTag true, the reply must begin with the title and lack
            // the view-state field.
            string page = Get("SearchingHelper/GetUrlContent?removeHtmlTag=true&url=" + Uri.EscapeDataString(Site.BaseUrl + "/templates/start.aspx?Page_id=3"));
            Assert.StartsWith("<title>Start</title>", page);
            Assert.DoesNotContain("__VIEWSTATE", page);

            // The address is expected to be unreachable, and the helper must then answer with an
            // empty string rather than an error.
            Assert.Equal("", Get("SearchingHelper/GetUrlContent?removeHtmlTag=false&url=" + Uri.EscapeDataString("http://127.0.0.1:1/none")));
        }
    }
}
