/*
 * Reuses the Get, Post and Json helpers of Part_029_Data_Tests through using static and follows
 * created pages, editor imports, repeated tracking deliveries and the document preview down to the
 * database and the rendered pages. Each test makes its own objects with NewObj or uses unique
 * names, so what it writes can be told apart from the seed's rows. The seed's list 2901 serves as
 * parent, template or document source.
 */
using System;
using System.Net.Http;
using Xunit;
using static Tests.Part_029_Data_Tests;
using static Tests.Site;

namespace Tests
{
    /// <summary>029 with 002 and 003 on the seed's news list (2901): a new content page's title, the editor XML's property
    /// ids (003's PropHelper, as the seed numbers the property fields), repeated tracking deliveries, the document preview's link.</summary>
    public class Part_029_NewsList_Tests
    {
        [Fact]
        public void CreateContentPage_SavesTheTitle_ShownInTheListAndOnThePage()
        {
            int list = NewObj(Unique("news"), 3, 2);   // a list of its own: the news list's publish list stays as the seed has it
            var created = Json(Post("Data/CreateContentPage", "TemplatePageId", "2902", "ParentContentListId", list.ToString(), "Title", "Meldung",
                "LanguageId", "0", "ClientId", "0", "ContactId", "1", "ContentPropertyId", "1"));
            // NewPageId comes back as an int through Json and is used as both the object id and
            // the page id below.
            int id = created["NewPageId"];
            // The list view shows the new page's id together with the title given to
            // CreateContentPage.
            Assert.Contains("<td>" + id + "</td><td>Meldung</td>", Get("PageContentList/Index?Id=" + list + "&webId=2&langId=0&caption=News"));
            // in the publish list (its properties saved, the title left empty as CreateContentPage stores it) it keeps its name
            Post("Content/SaveProperties", "ClientId", "0", "ObjWebId", "2", "ObjId", id.ToString(), "ObjPageId", id.ToString(), "ClassId", "3", "LanguageId", "0",
                "Fields[0].FieldKey", "CoFi_ContentName", "Fields[0].FieldType", "Textbox", "Fields[0].StringValue", "Meldung");
            // After SaveProperties the publish list row of this list and page carries the name as
            // its Title.
            Assert.Equal("Meldung", Scalar("SELECT Title FROM UNDA_Data_Publish_ListPage WHERE fk_UNDA_Data_Obj_id_List = @l AND fk_UNDA_Data_Obj_id_Page = @p", "@l", list, "@p", id));
            Assert.Contains("<td>" + id + "</td><td>Meldung</td>", Get("PageContentList/Index?Id=" + list + "&webId=2&langId=0&caption=News"));
            using (var client = Client())
                Assert.Contains("<h1 class=\"name\">Meldung</h1>", client.GetStringAsync("templates/contentproperty.aspx?Page_id=" + id + "&Lang=0").Result);
            // A title does not help an unknown template: creation still fails.
            Assert.Contains("\"IsSuccess\":false", Post("Data/CreateContentPage", "TemplatePageId", "999999", "ParentContentListId", "2901", "Title", "Meldung"));
        }

        [Fact]
        public void EditorImport_PutsAnEditedCaptionAndFilename_OnTheirProperties()
        {
            // A page with a known Caption and Filename, so their values can be found in the editor
            // XML and replaced.
            int id = NewObj(Unique("page"), 3, 2901);
            SetProperty(id, "Caption", "Alt");
            SetProperty(id, "Filename", "alt.htm");
            string xml = Get("Xml/GenerateEditor/" + id);
            // The caption is field 0 for language 0 in the editor XML.
            Assert.Contains("obj_prop_field_id=\"0\" language_id=\"0\"><value>Alt</value>", xml);
            // Each edit also adds x_modified, since only marked values are taken back. Filename is
            // field 20, as the seed numbers it.
            xml = xml.Replace("obj_prop_field_id=\"0\" language_id=\"0\"><value>Alt<", "obj_prop_field_id=\"0\" language_id=\"0\" x_modified=\"1\"><value>Neu<")
                .Replace("obj_prop_field_id=\"20\" language_id=\"0\"><value>alt.htm<", "obj_prop_field_id=\"20\" language_id=\"0\" x_modified=\"1\"><value>neu.htm<");

            var form = new MultipartFormDataContent();
            form.Add(new StringContent(id.ToString()), "id");
            form.Add(new StringContent("obj_" + id + ".xml"), "xmlname");
            // This import posts no contactId.
            form.Add(new ByteArrayContent(System.Text.Encoding.UTF8.GetBytes(xml)), "file", "obj.xml");
            using (var client = Client())
                Assert.Contains("\"Success\":true", client.PostAsync("ContentProperty/Xml/EditorImport", form).Result.Content.ReadAsStringAsync().Result);
            const string prop = "SELECT v.[value] FROM OBJ_PROP_VALUE v JOIN OBJ_PROP_FIELD f ON f.obj_prop_field_id = v.obj_prop_field_id WHERE v.obj_id = @o AND f.propertyname = @n";
            Assert.Equal("Neu", Scalar(prop, "@o", id, "@n", "Caption"));
            Assert.Equal("neu.htm", Scalar(prop, "@o", id, "@n", "Filename"));
            // Properties that were neither set nor marked must not get rows from the import;
            // Scalar yields null when no row matches.
            Assert.Null(Scalar(prop, "@o", id, "@n", "Rows"));
            Assert.Null(Scalar(prop, "@o", id, "@n", "Path"));
        }

        [Fact]
        public void ImportTracking_TakesEachDelivery_UnderNewKeys()
        {
            string url = "/news/" + Unique("t");
            // The same delivery twice, with a session row for client 0 and web object 2.
            for (int i = 0; i < 2; i++)
                Assert.Contains("\"IsSuccess\":true", Post("Data/ImportTracking", "data",
                    "{\"ListView\":[{\"fk_UNDA_Data_Obj_id\":2903,\"Url\":\"" + url + "\"}],\"ListSession\":[{\"fk_CORE_Base_Client_id\":0,\"fk_UNDA_Data_Obj_id_Web\":2}]}"));
            // Two distinct view ids for the one URL show that the second delivery was stored under
            // new keys, not merged into the first.
            Assert.Equal(2L, Convert.ToInt64(Scalar("SELECT COUNT(DISTINCT UNDA_Log_Obj_View_id) FROM UNDA_Log_Obj_View WHERE Url = @u", "@u", url)));
        }

        [Fact]
        public void PreviewDocument_LinksTheDocument_WhichDownloads()
        {
            Assert.Contains("<a href=\"/files/jahresbericht.pdf\">jahresbericht.pdf</a>", Get("Data/PreviewDocument?languageId=0&listId=2904&index=1&size=10&sortBy=filename"));
            using (var client = Client())
            {
                var file = client.GetAsync("files/jahresbericht.pdf").Result;
                // The file is served with the PDF media type, and its body begins with the PDF
                // signature.
                Assert.Equal("application/pdf", file.Content.Headers.ContentType.MediaType);
                Assert.StartsWith("%PDF", file.Content.ReadAsStringAsync().Result);
            }
        }
    }
}
