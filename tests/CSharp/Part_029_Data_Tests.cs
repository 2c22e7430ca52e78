/*
 * Calls the ContentProperty endpoints with plain HTTP requests and checks their JSON, XML or HTML
 * against the seeded list 2901, its pages and its document list. Get and Post each open a fresh
 * Site.Client, prefix the path with ContentProperty/ and return the body as text whatever the
 * status code; Json turns that text into the dictionaries and object arrays of
 * JavaScriptSerializer, so the tests index them through dynamic. Several tests write rows (the
 * sync log, tracking rows, created pages, editor imports) and read them back with Scalar. The
 * class belongs to the xUnit collection Intranet, so it does not run in parallel with other
 * classes of that collection.
 */
using System;
using System.Collections.Generic;
using System.Net.Http;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>029's data exchange with the intranet and the page editor (Data/..., Xml/..., Home/RelatedContentList) through
    /// 002's DataService, on the seed's list "news" (2901) with its pages 2902, 2903 and its document list 2904.</summary>
    [Collection("Intranet")]
    public class Part_029_Data_Tests
    {
        /// <summary>
        /// Internal so that other test classes can reuse it through using static. .Result blocks
        /// until the body has arrived, and an error page is returned as text like any other body.
        /// </summary>
        internal static string Get(string path)
        {
            using (var client = Site.Client())
                return client.GetAsync("ContentProperty/" + path).Result.Content.ReadAsStringAsync().Result;
        }

        /// <summary>
        /// The arguments alternate name and value; an odd count throws on nameValues[i + 1]. With
        /// no arguments it posts an empty form, which the tests use to provoke the endpoints'
        /// empty-input messages.
        /// </summary>
        internal static string Post(string path, params string[] nameValues)
        {
            var form = new List<KeyValuePair<string, string>>();
            for (int i = 0; i < nameValues.Length; i += 2) form.Add(new KeyValuePair<string, string>(nameValues[i], nameValues[i + 1]));
            using (var client = Site.Client())
                return client.PostAsync("ContentProperty/" + path, new FormUrlEncodedContent(form)).Result.Content.ReadAsStringAsync().Result;
        }

        /// <summary>
        /// Objects come back as Dictionary&lt;string, object&gt; and arrays as object[]; numbers in
        /// int range come back as int and true or false as bool, which is why the assertions
        /// compare against plain ints and pass IsSuccess straight to Assert.True.
        /// </summary>
        internal static dynamic Json(string text) { return new JavaScriptSerializer().DeserializeObject(text); }

        [Fact]
        public void Export_GivesTheRowsOfEachTableOfTheKind()
        {
            // the intranet's hash: its ExportSecureDto (the host it asks, the time) encrypted with the HashKey of /ContentProperty
            string hash = "&hash=" + Uri.EscapeDataString(Renmenex.Utility.CUSecurity.__Encrypt("{\"Host\":\"" + new Uri(Site.BaseUrl).Host + "\",\"Timestamp\":\"" + DateTime.Now.ToString("s") + "\"}", "renmenex-export"));
            string bases = Get("Data/Export?dataType=base" + hash);
            Assert.Contains("\"TableName\":\"UNDA_Base_ContentThemes_Lang\",\"Data\":[{", bases);
            Assert.Contains("\"Research\"", bases);
            Assert.Contains("\"TableName\":\"UNDA_Code_Rights\"", Get("Data/Export?dataType=code" + hash));
            Assert.Contains("\"TableName\":\"CONT_Data_ADUsers\"", Get("Data/Export?dataType=contact" + hash));
            // An unknown dataType gives an empty JSON array, not an error.
            Assert.Equal("[]", Get("Data/Export?dataType=unknown" + hash));
            // The same request without the hash must return no table at all.
            Assert.DoesNotContain("TableName", Get("Data/Export?dataType=contact"));
        }

        [Fact]
        public void PublishList_GivesThePagesOfTheList_WithTheirNames()
        {
            // DetailId 0 asks for every page of the list, two in the seed; a page id puts that
            // page first.
            var pages = (object[])Json(Get("Data/PublishList?ListId=2901&DetailId=0"))["Pages"];
            Assert.Equal(2, pages.Length);
            Assert.Equal("Zweite Meldung", ((dynamic)Json(Get("Data/PublishList?ListId=2901&DetailId=2903"))["Pages"][0])["Title"]);
            // An unknown list still gives a Pages array, just an empty one.
            Assert.Empty((object[])Json(Get("Data/PublishList?ListId=999999&DetailId=0"))["Pages"]);
        }

        [Fact]
        public void PublishFullProp_GivesThePropertiesOfThePage_AndXmlGenerateWritesThem()
        {
            // Properties, Themes and PropertiesLangs are separate arrays of table rows; the page
            // has two language rows.
            var full = Json(Get("Data/PublishFullProp?objId=2902"));
            Assert.Equal(2902, full["Properties"][0]["fk_UNDA_Data_Obj_id"]);
            Assert.Equal(2901, full["Themes"][0]["fk_UNDA_Base_ContentThemes_id"]);
            Assert.Equal(2, ((object[])full["PropertiesLangs"]).Length);
            Assert.Empty((object[])Json(Get("Data/PublishFullProp?objId=999999"))["Properties"]);
            // Generate writes the page's XML, which is then served as Xml/2902.xml.
            Assert.Contains("\"Success\":true", Get("Xml/Generate?objId=2902"));
            Assert.Contains("<fk_UNDA_Base_ContentThemes_id>2901</fk_UNDA_Base_ContentThemes_id>", Get("Xml/2902.xml"));
        }

        [Fact]
        public void PublishDocumentList_AndPreview_GiveTheDocumentsOfTheList()
        {
            Assert.Contains("\"FileName\":\"jahresbericht.pdf\"", Get("Data/PublishDocumentList?objId=2904&clientId=0"));
            Assert.Contains(">jahresbericht.pdf</a>", Get("Data/PreviewDocument?languageId=0&listId=2904&index=1&size=10&sortBy=filename"));
            // The id list is split on commas; the non-numeric entry x must not stop document 2905
            // from being returned.
            Assert.Contains("\"ObjIdDocument\":2905", Get("Data/GetPublishDocumentToSync?ClientId=0&ObjIdDocuments=2905,x"));
            // An unknown list gives an empty body, not an empty table.
            Assert.Equal("", Get("Data/PreviewDocument?languageId=0&listId=999999&index=1&size=10&sortBy=filename"));
        }

        [Fact]
        public void RelatedContentList_ListsThePagesSharingATheme()
        {
            string html = Get("Home/RelatedContentList/2902");
            Assert.Contains("<li data-id=\"2903\">Zweite Meldung</li>", html);
            // The page asked about never appears in its own related list.
            Assert.DoesNotContain("2902", html);
            Assert.DoesNotContain("<li", Get("Home/RelatedContentList/999999"));
        }

        [Fact]
        public void Sync_SendsTheData_AndTheIntranetReportsItFinished()
        {
            // Sync writes a new row to UNDA_Log_SyncBase. The highest id is taken as that row,
            // which holds only while no other sync runs at the same time.
            Assert.Contains("\"IsSuccess\":true", Post("Data/Sync", "syncDate", "2026-12-01 10:00", "dataType", "both"));
            int dataId = Convert.ToInt32(Scalar("SELECT MAX(UNDA_Log_SyncBase_id) FROM UNDA_Log_SyncBase"));
            Assert.Equal(3L, Convert.ToInt64(Scalar("SELECT Status FROM UNDA_Log_SyncBase WHERE UNDA_Log_SyncBase_id = @d", "@d", dataId)));
            // PublishResult is the intranet's callback: it overwrites the status of the sync row
            // with the statusId it receives.
            Get("Data/PublishResult?dataId=" + dataId + "&statusId=4");
            Assert.Equal(4L, Convert.ToInt64(Scalar("SELECT Status FROM UNDA_Log_SyncBase WHERE UNDA_Log_SyncBase_id = @d", "@d", dataId)));
            // Without a syncDate the sync reports failure.
            Assert.Contains("\"IsSuccess\":false", Post("Data/Sync", "syncDate", "", "dataType", "both"));
        }

        [Fact]
        public void ImportTracking_AddsTheRowsOfTheFrontEnd()
        {
            // A unique URL lets the inserted tracking row be found again.
            string url = "/news/" + Unique("t");
            Assert.Contains("\"IsSuccess\":true", Post("Data/ImportTracking", "data", "{\"ListView\":[{\"fk_UNDA_Data_Obj_id\":2902,\"Url\":\"" + url + "\"}]}"));
            Assert.Equal(2902L, Convert.ToInt64(Scalar("SELECT fk_UNDA_Data_Obj_id FROM UNDA_Log_Obj_View WHERE Url = @u", "@u", url)));
            // A post without data answers with a message instead of a row.
            Assert.Contains("Empty data", Post("Data/ImportTracking"));
        }

        [Fact]
        public void CreateContentPage_CopiesTheTemplatePage_AndCopyFrontendPropertiesWritesItsXml()
        {
            // Copies template page 2902 as a new child of 2901 with its own caption. ContactId and
            // ContentPropertyId are posted along with it.
            var created = Json(Post("Data/CreateContentPage", "TemplatePageId", "2902", "ParentContentListId", "2901", "Title", "Neue Meldung",
                "LanguageId", "0", "ClientId", "0", "ContactId", "1", "ContentPropertyId", "1"));
            Assert.True(created["IsSuccess"]);
            int id = created["NewPageId"];
            Assert.Equal("Neue Meldung", Scalar("SELECT caption FROM OBJ WHERE obj_id = @o", "@o", id));
            Assert.Equal(2901L, Convert.ToInt64(Scalar("SELECT parent_obj_id FROM OBJ_RELATIONS WHERE child_obj_id = @o", "@o", id)));
            // The new page's theme comes over from the template through its properties row, so the
            // theme is reached by joining on that row's id.
            Assert.Equal(2901L, Convert.ToInt64(Scalar(@"SELECT t.fk_UNDA_Base_ContentThemes_id FROM UNDA_Data_ObjContent_Themes t JOIN UNDA_Data_ObjContent_Properties p
                ON p.UNDA_Data_ObjContent_Properties_id = t.fk_UNDA_Data_ObjContent_Properties_id WHERE p.fk_UNDA_Data_Obj_id = @o", "@o", id)));

            Assert.Contains("\"IsSuccess\":true", Get("Content/CopyFrontendProperties?sourceId=2903&destinationId=" + id + "&parentId=2901"));
            // After the copy, the page's XML is named after the parent and the new page, joined by
            // a dash.
            Assert.Contains("<fk_UNDA_Data_Obj_id>" + id + "</fk_UNDA_Data_Obj_id>", Get("Xml/2901-" + id + ".xml"));
            // An unknown template page fails instead of creating an empty page.
            Assert.Contains("\"IsSuccess\":false", Post("Data/CreateContentPage", "TemplatePageId", "999999", "ParentContentListId", "2901"));
        }

        [Fact]
        public void EditorImport_TakesBackTheXmlOfGenerateEditor()
        {
            string xml = Get("Xml/GenerateEditor/2903");
            Assert.Contains("<page_obj id=\"2903\" objName=\"second-news\" level=\"0\"", xml);
            Assert.Contains("<obj id=\"2903\" objname=\"second-news\"", xml);
            Assert.Contains("<value>/templates/contentproperty.aspx</value>", xml);

            // Saved twice under one name, as the editor does within a minute.
            string xmlname = Unique("obj_") + ".xml";
            for (int i = 0; i < 2; i++)
            {
                var form = new MultipartFormDataContent();
                form.Add(new StringContent("2903"), "id");
                form.Add(new StringContent(xmlname), "xmlname");
                form.Add(new StringContent("7"), "contactId");
                // x_modified marks the object as edited; the import applies the object only with
                // this mark. Each of the two posts sends the same file under the same xmlname.
                form.Add(new ByteArrayContent(System.Text.Encoding.UTF8.GetBytes(xml.Replace("<obj id=\"2903\"", "<obj x_modified=\"1\" id=\"2903\""))), "file", "obj.xml");
                using (var client = Site.Client())
                    Assert.Contains("\"Success\":true", client.PostAsync("ContentProperty/Xml/EditorImport", form).Result.Content.ReadAsStringAsync().Result);
            }
            // The import writes the posted contactId into the object and into its publish list
            // row.
            Assert.Equal(7L, Convert.ToInt64(Scalar("SELECT last_user FROM OBJ WHERE obj_id = 2903")));
            Assert.Equal(7L, Convert.ToInt64(Scalar("SELECT UserID_Modified FROM UNDA_Data_Publish_ListPage WHERE fk_UNDA_Data_Obj_id_Page = 2903")));
            // Without a file part the import answers with a message.
            Assert.Contains("no upload file", Post("Xml/EditorImport"));
        }
    }
}
