/*
 * Each test builds a container with one text object under page 3 by direct SQL, then posts a
 * hand-built object file as multipart form data to the editor import and reads OBJ, OBJ_RELATIONS
 * and OBJ_PROP_VALUE to see what the import wrote. The file has four sections: objects, relations,
 * property values and the recycle bin. Inside a file, a negative id links a new object to its
 * relations and values until the import gives it a real id. Import returns the raw response, so
 * the failure test can check the status, while Json first requires 200 and then parses the answer.
 */
using System;
using System.Collections.Generic;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Web.Script.Serialization;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>003 Renmenex.ObjectXml: the object file of the page editor, read by 029's import
    /// (ContentProperty/Xml/EditorImport, ImportObjectXml): new objects (x_new, negative ids) are created under their
    /// parent, changed values (x_modified) written, saved objects in the recycleBin deleted. Posted as a preview import
    /// without a contact, on a container of its own under the seed's start page 3.</summary>
    public class Part_003_Tests
    {
        /// <summary>A container under page 3 with one text field whose value is "before"; returns both ids.</summary>
        static int[] NewContainerWithText()
        {
            // last_insert_rowid() is SQLite's id of the last insert on the same connection, so the
            // insert and the id read have to run in one command.
            int container = Convert.ToInt32(Scalar("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('content003', 4, 'content003'); SELECT last_insert_rowid()"));
            // Hangs the container under page 3, the page id that Import posts.
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (3, @c, 1, 3, 9)", "@c", container);
            int text = Convert.ToInt32(Scalar("INSERT INTO OBJ (objname, obj_class_id, caption) VALUES ('text003', 5, 'text003'); SELECT last_insert_rowid()"));
            Scalar("INSERT INTO OBJ_RELATIONS (parent_obj_id, child_obj_id, type, status, position) VALUES (@c, @t, 1, 3, 1)", "@c", container, "@t", text);
            // Field 1 in language 0 starts as "before", so a written change shows up as a
            // different value.
            Scalar("INSERT INTO OBJ_PROP_VALUE (obj_id, obj_prop_field_id, language_id, value) VALUES (@t, 1, 0, 'before')", "@t", text);
            // Index 0 is the container and index 1 the text object, the order every test relies
            // on.
            return new[] { container, text };
        }

        /// <summary>Posts the object file as the editor does (the file, the page id, its name) and returns the answer.</summary>
        static HttpResponseMessage Import(string xml)
        {
            using (var client = Site.Client())
            using (var form = new MultipartFormDataContent())
            {
                // A fresh GUID per call gives each posted file its own name, so imports in one run
                // do not clash; the same name is also sent as xmlname.
                string name = "obj003_" + Guid.NewGuid().ToString("N") + ".xml";
                form.Add(new ByteArrayContent(Encoding.UTF8.GetBytes(xml)), "file", name);
                form.Add(new StringContent("3"), "id");
                form.Add(new StringContent(name), "xmlname");
                // An empty contactId posts the import without a contact, together with the preview
                // flag.
                form.Add(new StringContent(""), "contactId");
                form.Add(new StringContent("true"), "isPreview");
                // .Result blocks until the answer arrives, so the tests stay synchronous.
                return client.PostAsync("ContentProperty/Xml/EditorImport", form).Result;
            }
        }

        /// <summary>
        /// Asserting the status first turns a server error into a clear status mismatch instead of
        /// a failure to parse an error page.
        /// </summary>
        static Dictionary<string, object> Json(HttpResponseMessage response)
        {
            Assert.Equal(HttpStatusCode.OK, response.StatusCode);
            // JavaScriptSerializer returns JSON true as a boxed bool, which is why the callers
            // compare ["Success"] with true.
            return new JavaScriptSerializer().Deserialize<Dictionary<string, object>>(response.Content.ReadAsStringAsync().Result);
        }

        [Fact]
        public void EditorImport_CreatesTheNewObjectUnderItsParent_AndWritesTheChangedValue()
        {
            int[] ids = NewContainerWithText();
            // The existing text object is listed without flags, the new object -5 carries x_new, a
            // new relation puts -5 under the container, and two values follow: one new for -5 and
            // one marked x_modified for the existing text.
            string xml = "<objects><OBJ_LIST>"
                + "<obj id=\"" + ids[1] + "\" objname=\"text003\" obj_class_id=\"5\" caption=\"text003\" status_obj=\"1\" />"
                + "<obj id=\"-5\" objname=\"new003\" obj_class_id=\"5\" caption=\"new003\" x_new=\"1\" />"
                + "</OBJ_LIST><REL_LIST>"
                + "<obj_relation id=\"0\" child_obj_id=\"-5\" parent_obj_id=\"" + ids[0] + "\" position=\"2\" mode=\"1\" type=\"1\" status=\"1\" x_new=\"1\" />"
                + "</REL_LIST><PROP_LIST>"
                + "<obj_prop_value id=\"0\" obj_id=\"-5\" obj_prop_field_id=\"1\" language_id=\"0\" x_new=\"1\"><value><![CDATA[created by the import]]></value></obj_prop_value>"
                + "<obj_prop_value id=\"1\" obj_id=\"" + ids[1] + "\" obj_prop_field_id=\"1\" language_id=\"0\" x_modified=\"2026-01-01T10:00:00\"><value><![CDATA[after]]></value></obj_prop_value>"
                + "</PROP_LIST><recycleBin /></objects>";

            Assert.Equal(true, Json(Import(xml))["Success"]);

            // The join finds the new object only through a relation under the container, so the
            // check covers the link and the real id that replaced -5.
            object created = Scalar("SELECT o.obj_id FROM OBJ o JOIN OBJ_RELATIONS r ON r.child_obj_id = o.obj_id WHERE r.parent_obj_id = @c AND o.objname = 'new003' AND o.obj_class_id = 5", "@c", ids[0]);
            Assert.NotNull(created);
            // The id from the previous query is passed on as a parameter; the new object's value
            // must be the one given for -5.
            Assert.Equal("created by the import", Scalar("SELECT value FROM OBJ_PROP_VALUE WHERE obj_id = @o AND obj_prop_field_id = 1 AND language_id = 0", "@o", created));
            Assert.Equal("after", Scalar("SELECT value FROM OBJ_PROP_VALUE WHERE obj_id = @t AND obj_prop_field_id = 1 AND language_id = 0", "@t", ids[1]));
            // the changed object is marked changed for the publishing of its page
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT status FROM OBJ_RELATIONS WHERE parent_obj_id = @c AND child_obj_id = @t", "@c", ids[0], "@t", ids[1])));
        }

        [Fact]
        public void EditorImport_LinksANewEntry_UnderEachOfItsParents()
        {
            // Two separate containers, so each parent link can be checked on its own.
            int[] first = NewContainerWithText(), second = NewContainerWithText();
            // One new object, -6, with two new relations to different parents, which differ only
            // in their mode values 1 and 2.
            string xml = "<objects><OBJ_LIST>"
                + "<obj id=\"-6\" objname=\"entry003\" obj_class_id=\"4\" caption=\"entry003\" x_new=\"1\" />"
                + "</OBJ_LIST><REL_LIST>"
                + "<obj_relation id=\"0\" child_obj_id=\"-6\" parent_obj_id=\"" + first[0] + "\" position=\"2\" mode=\"1\" type=\"1\" status=\"1\" x_new=\"1\" />"
                + "<obj_relation id=\"0\" child_obj_id=\"-6\" parent_obj_id=\"" + second[0] + "\" position=\"2\" mode=\"2\" type=\"1\" status=\"1\" x_new=\"1\" />"
                + "</REL_LIST><PROP_LIST /><recycleBin /></objects>";

            Assert.Equal(true, Json(Import(xml))["Success"]);

            // The new object is found through the first container.
            object entry = Scalar("SELECT o.obj_id FROM OBJ o JOIN OBJ_RELATIONS r ON r.child_obj_id = o.obj_id WHERE r.parent_obj_id = @c AND o.objname = 'entry003'", "@c", first[0]);
            Assert.NotNull(entry);
            // One relation under the second container to the same object id shows the entry was
            // linked twice and not created twice.
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE parent_obj_id = @c AND child_obj_id = @e", "@c", second[0], "@e", entry)));
        }

        [Fact]
        public void EditorImport_DeletesTheSavedObjectsOfTheRecycleBin()
        {
            int[] ids = NewContainerWithText();
            // The bin holds the saved text object and an object with negative id -7 that exists in
            // no table.
            string xml = "<objects><OBJ_LIST /><REL_LIST /><PROP_LIST /><recycleBin>"
                + "<obj id=\"" + ids[1] + "\" objname=\"text003\" obj_class_id=\"5\" caption=\"text003\" />"
                + "<obj id=\"-7\" objname=\"unsaved003\" obj_class_id=\"5\" caption=\"unsaved003\" />"
                + "</recycleBin></objects>";

            // The import must succeed even though the bin names an object that was never saved.
            Assert.Equal(true, Json(Import(xml))["Success"]);

            // No relation may still point at the deleted text object.
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM OBJ_RELATIONS WHERE child_obj_id = @t", "@t", ids[1])));
        }

        [Fact]
        public void EditorImport_OfAFileThatIsNoXml_FailsAndCreatesNothing()
        {
            int[] ids = NewContainerWithText();
            // The string stops inside REL_LIST, before its closing tag and before </objects>, so
            // it is not well-formed XML.
            string broken = "<objects><OBJ_LIST><obj id=\"-5\" objname=\"broken003\" obj_class_id=\"5\" caption=\"broken003\" x_new=\"1\" /></OBJ_LIST><REL_LIST>"
                + "<obj_relation id=\"0\" child_obj_id=\"-5\" parent_obj_id=\"" + ids[0] + "\" position=\"2\" mode=\"1\" type=\"1\" status=\"1\" x_new=\"1\" />";

            // Import is used directly and not through Json, which would require status 200.
            Assert.Equal(HttpStatusCode.InternalServerError, Import(broken).StatusCode);

            // Nothing named broken003 may exist, so the object listed before the break was not
            // written either.
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM OBJ WHERE objname = 'broken003'")));
        }
    }
}
