/*
 * Builds a container holding one file object in a topic of its own, and a contact with chosen
 * document rights on a topic. It logs that contact in through CULogin so the client's cookie
 * carries the session, then asks PublicGetFile.ashx for the container. The facts check that only
 * the right rights on the container's own topic get the file, whether it is read from the site
 * folder or from a documentstore row, and that a database send raises the row's access counter.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Http;
using System.Text;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>049 PublicGetFile.ashx on the public site: a front-end contact logged in through 009's CULogin
    /// (047 CUSessionState in the session) asks for ?obj=&lt;container&gt;&amp;language=; the container's first file is
    /// checked against the contact's document rights on the container's category topic (006 Action) and sent from
    /// the public site's folder (published) or from the database store (FileStore 1).</summary>
    public class Part_049_Tests
    {
        /// <summary>A container on the start page in a category topic of its own, with a published file object
        /// under /files049/; returns (container, file object, file name, topic).</summary>
        static Tuple<int, int, string, int> Document()
        {
            // The tag makes the object names and the file name unique per call.
            string tag = Guid.NewGuid().ToString("N").Substring(0, 8);
            int container = NewObj("doc" + tag, 4, 3, 1);
            // The file object is a child of the container, so the handler finds it as the
            // container's first file.
            int file = NewObj("file" + tag, 9, container, 3);
            SetProperty(file, "Filename", tag + ".txt");
            // Path matches the files049 folder that WriteSiteFile fills under the site's root.
            SetProperty(file, "Path", "/files049/");
            SetProperty(file, "TemplatePath", "/files049/");
            // The topic is 7000 plus the absolute remainder of the tag's hash by 100000, so it
            // lies from 7000 to 106999; a hash of -1234567 gives remainder -34567 and topic 41567.
            int topic = 7000 + Math.Abs(tag.GetHashCode() % 100000);
            // Puts the container in the topic, as a checked row.
            Scalar("INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked) VALUES (@o, @t, 1)", "@o", container, "@t", topic);
            return Tuple.Create(container, file, tag + ".txt", topic);
        }

        /// <summary>A front-end contact with a login, subscribed to the topic with these document rights; returns its username.</summary>
        static string Contact(int topic, params int[] rights)
        {
            string user = "doc" + Guid.NewGuid().ToString("N").Substring(0, 8);
            // The batch's last statement returns the new contact's id; its password is the one
            // LoggedIn posts.
            int contact = Convert.ToInt32(Scalar("INSERT INTO NL_CONTACT (firstname, surname, email, fk_language_id, username, password, fk_contactstatus_id, fk_contacttype_id) " +
                "VALUES ('Doc', 'User', @e, 0, @u, 'Doc2024', 3, 1); SELECT last_insert_rowid()", "@e", user + "@example.com", "@u", user));
            // The contact subscribes to the topic even when no rights are given.
            Scalar("INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked) VALUES (@c, @t, 1)", "@c", contact, "@t", topic);
            // Each right id becomes its own rights row on that topic.
            foreach (int r in rights)
                Scalar("INSERT INTO NL_CONTACT_CATEGORIES_TOPICS_RIGHTS (fk_contact_id, fk_categories_topics_id, fk_rights_id) VALUES (@c, @t, @r)", "@c", contact, "@t", topic, "@r", r);
            return user;
        }

        static HttpClient LoggedIn(string user)
        {
            var client = Site.Client();
            var form = new FormUrlEncodedContent(new Dictionary<string, string> {
                { "LoginToDo", "1" }, { "LoginKind", "1" }, { "LoginCheckCategoryFormId", "0" },
                { "LoginUsername", user }, { "LoginPassword", "Doc2024" } });
            // A 302 means the login worked; redirects are not followed, and the session cookie
            // stays in the client, which the caller disposes.
            Assert.Equal(HttpStatusCode.Found, client.PostAsync("CULogin/_Default.aspx", form).Result.StatusCode);
            return client;
        }

        static HttpResponseMessage Get(HttpClient client, int container)
        {
            // Language 0 matches the language the properties were saved in.
            return client.GetAsync("PublicGetFile.ashx?obj=" + container + "&language=0").Result;
        }

        static void WriteSiteFile(string name, string content)
        {
            // The site's folder lies under CU_RUN, or under the relative folder run when that is
            // unset.
            string folder = Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "root", "files049");
            Directory.CreateDirectory(folder);
            System.IO.File.WriteAllText(Path.Combine(folder, name), content);
        }

        [Fact]
        public void ContactWithTheDownloadRightGetsThePublishedFile()
        {
            var doc = Document();
            WriteSiteFile(doc.Item3, "report 049");
            // This contact holds right 1 on the container's topic.
            using (var client = LoggedIn(Contact(doc.Item4, 1)))
            {
                var response = Get(client, doc.Item1);
                Assert.Equal(HttpStatusCode.OK, response.StatusCode);
                Assert.Equal("report 049", response.Content.ReadAsStringAsync().Result);
                // The file is sent as an attachment under its own name.
                Assert.Contains(doc.Item3, response.Content.Headers.ContentDisposition.ToString());
            }
        }

        [Fact]
        public void ContactWithoutTheDownloadRightAndAnonymousCallerAreRefused()
        {
            var doc = Document();
            WriteSiteFile(doc.Item3, "secret 049");
            // Rights 2 and 4 without right 1 are refused with 403, and the body does not include
            // the file's text.
            using (var client = LoggedIn(Contact(doc.Item4, 2, 4)))
            {
                var response = Get(client, doc.Item1);
                Assert.Equal(HttpStatusCode.Forbidden, response.StatusCode);
                Assert.DoesNotContain("secret", response.Content.ReadAsStringAsync().Result);
            }
            // the right on another topic grants nothing here
            using (var client = LoggedIn(Contact(doc.Item4 + 1, 1)))
                Assert.Equal(HttpStatusCode.Forbidden, Get(client, doc.Item1).StatusCode);
            // A client that never logged in has no session and is refused too.
            using (var client = Site.Client())
                Assert.Equal(HttpStatusCode.Forbidden, Get(client, doc.Item1).StatusCode);
        }

        [Fact]
        public void FileStoredInTheDatabaseIsSentFromThereAndCounted()
        {
            var doc = Document();
            // FileStore 1 sends the file from the database; no site file is written, so the text
            // can only come from the row.
            SetProperty(doc.Item2, "FileStore", "1");
            // The counter starts at 4, and the size 7 is the length of "from db".
            int stored = Convert.ToInt32(Scalar("INSERT INTO documentstore (accesscounter, [path], filename, filetype, deleted, size, fileobj, contenttype) " +
                "VALUES (4, '/files049/', @f, 'txt', 0, 7, @b, 'text/plain'); SELECT last_insert_rowid()", "@f", doc.Item3, "@b", Encoding.ASCII.GetBytes("from db")));
            using (var client = LoggedIn(Contact(doc.Item4, 1)))
            {
                var response = Get(client, doc.Item1);
                Assert.Equal(HttpStatusCode.OK, response.StatusCode);
                Assert.Equal("from db", response.Content.ReadAsStringAsync().Result);
                Assert.Equal("text/plain", response.Content.Headers.ContentType.MediaType);
            }
            // One send raises the counter from 4 to 5.
            Assert.Equal(5, Convert.ToInt32(Scalar("SELECT accesscounter FROM documentstore WHERE id = @i", "@i", stored)));
        }
    }
}
