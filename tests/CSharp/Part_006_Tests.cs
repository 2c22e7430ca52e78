/*
 * Calls the content update library the way its callers do and checks the results in the database
 * and the test folder. Document builds a container and a file object under the start page, a
 * _CUB_FILES row linked to that object, and a category topic for the container. ContactWithRights
 * subscribes contacts to that topic with chosen rights, which the action checks then compare. The
 * document manager fields and the upload read the current HttpContext, so they run inside
 * InRequest, which sets a fake request rooted at the test folder and clears it again afterwards.
 * The static constructor reads the DSN before any test runs.
 */
using System;
using System.IO;
using System.Web;
using Renmenex.ContentUpdate;
using Renmenex.ContentUpdate.CUBusinessLogic;
using Xunit;
using Action = Renmenex.ContentUpdate.CUBusinessLogic.Action;
using CUFile = Renmenex.ContentUpdate.File;
using HttpPostedFile = Renmenex.ContentUpdate.CUBusinessLogic.HttpPostedFile;
using static Tests.Site;

namespace Tests
{
    /// <summary>006 Renmenex.ContentUpdate.CUBusinessLogic as its callers use it: 049's download check
    /// (Action.AllowUserToDoActionOnFile), 044's document manager (DocumentManager_FieldToDisplay), the upload into a
    /// CU file object (FileUpload.NewUpdateFile) and 013's/024's request reader (Helper.ReadToEnd), on the database at
    /// CU_DSN. Each test makes its own container (class 4) with a file object (class 9) under the seed's start page.</summary>
    public class Part_006_Tests
    {
        /// <summary>
        /// A static constructor runs once, before the class is first used. If the config has no
        /// DSN, the class fails here before any test starts.
        /// </summary>
        static Part_006_Tests()
        {
            // 005's Utility keeps the DSN of the first read: read it from the test config
            Assert.NotEqual("", Utility.ConnString);
        }

        /// <summary>A container on the start page holding a file object that uses a stored file, the container in a
        /// category topic of its own; returns (container, file object, _CUB_FILES id, topic).</summary>
        static Tuple<int, int, int, int> Document()
        {
            // Eight hex characters of a GUID make the object names, file name and topic differ for
            // each call.
            string tag = Guid.NewGuid().ToString("N").Substring(0, 8);
            // Class 4 container under page 3; the file object (class 9) is created under it on the
            // next line.
            int container = NewObj("doc" + tag, 4, 3);
            int file = NewObj("file" + tag, 9, container);
            // Filename and TemplatePath point the file object at the stored file that the
            // _CUB_FILES row describes.
            SetProperty(file, "Filename", tag + ".pdf");
            SetProperty(file, "TemplatePath", "/files006/");
            // The row is marked in use, and the insert and last_insert_rowid() share one command
            // so the id belongs to this row.
            int cubFile = Convert.ToInt32(Scalar("INSERT INTO _CUB_FILES (templatepath, filename, referFilename, FileType, inused) VALUES ('files006', @f, @f, 'pdf', 1); SELECT last_insert_rowid()", "@f", tag + ".pdf"));
            // Links the stored file to the file object, the link the upload test later expects for
            // its own file.
            Scalar("INSERT INTO _CUB_FILES_Object (fk_CUB_FILES_Id, fk_obj_id) VALUES (@c, @o)", "@c", cubFile, "@o", file);
            // The remainder of division by 100000 lies between -99999 and 99999, so Math.Abs
            // cannot overflow and the topic lies between 6000 and 105999. For example, a remainder
            // of -1234 gives topic 7234.
            int topic = 6000 + Math.Abs(tag.GetHashCode() % 100000);
            // The container is filed under the topic, so the rights checks go through this topic.
            Scalar("INSERT INTO NL_OBJ_CATEGORIES_TOPICS (fk_obj_id, fk_categories_topics_id, checked) VALUES (@o, @t, 1)", "@o", container, "@t", topic);
            return Tuple.Create(container, file, cubFile, topic);
        }

        /// <summary>A front-end contact subscribed to the topic with the given document rights (Right.RightEnum ids).</summary>
        static int ContactWithRights(int topic, params int[] rights)
        {
            // A random local part gives each contact a unique email.
            int contact = Convert.ToInt32(Scalar("INSERT INTO NL_CONTACT (firstname, surname, email, fk_language_id) VALUES ('Doc', 'User', @e, 0); SELECT last_insert_rowid()",
                "@e", Guid.NewGuid().ToString("N").Substring(0, 8) + "@example.com"));
            // Subscribing to the topic comes first. A contact given no rights is only subscribed.
            Scalar("INSERT INTO NL_CONTACT_CATEGORIES_TOPICS (fk_contact_id, fk_categories_topics_id, checked) VALUES (@c, @t, 1)", "@c", contact, "@t", topic);
            // One rights row per right given, all on the same topic.
            foreach (int r in rights)
                Scalar("INSERT INTO NL_CONTACT_CATEGORIES_TOPICS_RIGHTS (fk_contact_id, fk_categories_topics_id, fk_rights_id) VALUES (@c, @t, @r)", "@c", contact, "@t", topic, "@r", r);
            return contact;
        }

        static CUFile LoadFile(int id)
        {
            // Loads a file object by its object id, a fresh instance each time so every check
            // reads the current database state.
            var file = new CUFile();
            file.Load(id);
            return file;
        }

        [Fact]
        public void DownloadCheckGrantsTheActionsOfTheUsersRightsOnTheDocumentsTopic()
        {
            // 049 PublicGetFile.IsAllowedToDownload: AllowUserToDoActionOnFile(action, userID, file)
            var doc = Document();
            // Download is this contact's only right.
            int reader = ContactWithRights(doc.Item4, (int)Right.RightEnum.Download);
            // Download allows only the viewing download. Delete and single upload are refused.
            Assert.True(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DowloadingForViewing, reader, LoadFile(doc.Item2)));
            Assert.False(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DeleteDocument, reader, LoadFile(doc.Item2)));
            Assert.False(Action.AllowUserToDoActionOnFile(Action.ActionEnum.UploadSingleDocument, reader, LoadFile(doc.Item2)));

            // upload and delete rights: their own actions, not the download
            int editor = ContactWithRights(doc.Item4, (int)Right.RightEnum.Upload, (int)Right.RightEnum.Delete);
            // Upload and Delete each allow their own action.
            Assert.True(Action.AllowUserToDoActionOnFile(Action.ActionEnum.UploadSingleDocument, editor, LoadFile(doc.Item2)));
            Assert.True(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DeleteDocument, editor, LoadFile(doc.Item2)));
            // Holding other rights does not bring the download with it.
            Assert.False(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DowloadingForViewing, editor, LoadFile(doc.Item2)));

            // a contact with no rights on the document's topic, and the same through the object id
            int stranger = ContactWithRights(doc.Item4 + 1, (int)Right.RightEnum.Download);
            // The stranger has Download, but on topic Item4 + 1, which the document is not filed
            // under, so nothing is granted.
            Assert.False(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DowloadingForViewing, stranger, LoadFile(doc.Item2)));
            // The same check by the container's object id gives the same answer for both contacts.
            Assert.True(Action.AllowUserToDoActionOnObj(Action.ActionEnum.DowloadingForViewing, reader, doc.Item1));
            Assert.False(Action.AllowUserToDoActionOnObj(Action.ActionEnum.DowloadingForViewing, stranger, doc.Item1));
        }

        [Fact]
        public void CheckedOutFileLeavesOthersOnlyTheViewingDownloadAndTheHolderAllButIt()
        {
            var doc = Document();
            int holder = ContactWithRights(doc.Item4, (int)Right.RightEnum.Download, (int)Right.RightEnum.Delete);
            int other = ContactWithRights(doc.Item4, (int)Right.RightEnum.Download, (int)Right.RightEnum.Delete);
            // Checks the file out to the holder; both contacts have the same rights.
            Scalar("UPDATE _CUB_FILES SET fk_contact_id_checkedout = @c, date_checkedout = '2024-01-01 10:00:00' WHERE _CUB_FILES_Id = @f", "@c", holder, "@f", doc.Item3);

            // For everyone but the holder, a checked-out file allows only the viewing download,
            // and delete is refused.
            Assert.True(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DowloadingForViewing, other, LoadFile(doc.Item2)));
            Assert.False(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DeleteDocument, other, LoadFile(doc.Item2)));
            // For the holder it is the other way round: delete is allowed, and the viewing
            // download is refused.
            Assert.False(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DowloadingForViewing, holder, LoadFile(doc.Item2)));
            Assert.True(Action.AllowUserToDoActionOnFile(Action.ActionEnum.DeleteDocument, holder, LoadFile(doc.Item2)));
        }

        [Fact]
        public void UnknownObjectIdGrantsNothing()
        {
            var doc = Document();
            int reader = ContactWithRights(doc.Item4, (int)Right.RightEnum.Download);
            // An object id with no object behind it grants nothing, even to a contact with
            // Download.
            Assert.False(Action.AllowUserToDoActionOnObj(Action.ActionEnum.DowloadingForViewing, reader, 987654));
        }

        [Fact]
        public void DocumentManagerListsTheConfiguredFieldsWithTheirCaptionsAndRows()
        {
            // 044 CUFileManager: GetTableFieldsByContainer(masterEntry, pageLanguageID), then FieldType, FieldName,
            // TitleCaption and FieldRowsCount of each
            var doc = Document();
            // Three entries with the file: prefix and one plain name. file:colour is no known file
            // property, so its caption becomes the "Unknown" notice.
            SetProperty(doc.Item2, "FieldsToDisplayOnDocumentManagerTable", "file:filename, file:size, Headline, file:colour");
            // A class 5 object named like the plain entry, whose Rows value shows up as
            // FieldRowsCount.
            int headline = NewObj("Headline", 5, doc.Item1);
            SetProperty(headline, "Rows", "3");
            var master = new Container();
            master.Load(doc.Item1);

            // inside the page's request, where the labels are read
            InRequest(() =>
            {
                // Language 3 gives the English captions checked below, and language 0 gives
                // German.
                var fields = DocumentManager_FieldToDisplay.GetTableFieldsByContainer(master, 3);
                // One field per comma-separated entry, in the configured order.
                Assert.Equal(4, fields.Count);
                Assert.Equal(DocumentManager_FieldToDisplay.FieldDataOrigin.CUFileProperty, fields[0].FieldType);
                Assert.Equal("filename", fields[0].FieldName);
                Assert.Equal("File name", fields[0].TitleCaption);
                Assert.Equal("Size (KB)", fields[1].TitleCaption);
                Assert.Equal(DocumentManager_FieldToDisplay.FieldDataOrigin.CUProperty, fields[2].FieldType);
                Assert.Equal("Headline", fields[2].TitleCaption);
                Assert.Equal("3", fields[2].FieldRowsCount);
                Assert.StartsWith("Unknown File:Property configured!", fields[3].TitleCaption);

                // in German, and the detail list that is not configured is empty
                Assert.Equal("Dateiname", DocumentManager_FieldToDisplay.GetTableFieldsByContainer(master, 0)[0].TitleCaption);
                // With no detail fields configured, the detail list is empty, not null.
                Assert.Empty(DocumentManager_FieldToDisplay.GetDetailFieldsByContainer(master, 3));
            });
        }

        [Fact]
        public void ContainerWithoutFilesHasNoFieldsToDisplay()
        {
            // A container with no file object: the info field list must come back empty.
            int container = NewObj("empty" + Guid.NewGuid().ToString("N").Substring(0, 8), 4, 3);
            var master = new Container();
            master.Load(container);
            Assert.Empty(DocumentManager_FieldToDisplay.GetInfoFieldByContainer(master, 0));
        }

        static HttpPostedFile Posted(string name, byte[] content, int length)
        {
            // The length is passed apart from the stream, so a test can claim more bytes than the
            // stream holds.
            return new HttpPostedFile { FileName = name, ContentType = "application/pdf", ContentLength = length, InputStream = new MemoryStream(content) };
        }

        /// <summary>A request of an application in the test folder: the upload maps the template path through it.</summary>
        class TestRequest : System.Web.Hosting.SimpleWorkerRequest
        {
            /// <summary>
            /// The application root is the test folder, the page is default.aspx, the query is
            /// empty and the output goes to a StringWriter that is thrown away.
            /// </summary>
            public TestRequest() : base("/", AppDomain.CurrentDomain.BaseDirectory, "default.aspx", "", new StringWriter()) { }
            /// <summary>
            /// Leading slashes are trimmed so Path.Combine keeps the base folder: "/files006/" maps
            /// to the base directory's files006 folder.
            /// </summary>
            public override string MapPath(string path) { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, path.TrimStart('/')); }
        }

        static void InRequest(System.Action action)
        {
            // The finally block clears HttpContext.Current even when the action throws, so no
            // later test sees the fake request.
            HttpContext.Current = new HttpContext(new TestRequest());
            try { action(); }
            finally { HttpContext.Current = null; }
        }

        [Fact]
        public void UploadWritesTheFileToItsTemplatePathAndRecordsItAsUsedByTheFileObject()
        {
            var doc = Document();
            // The folder the template path maps to has to exist before the upload writes into it.
            string folder = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "files006");
            Directory.CreateDirectory(folder);
            string name = "report" + Guid.NewGuid().ToString("N").Substring(0, 6) + ".pdf";
            byte[] content = new byte[5000];
            // A fixed seed gives the same 5000 bytes on every run.
            new Random(6).NextBytes(content);

            var file = LoadFile(doc.Item2);
            // The file instance is passed in, so the properties checked below are read from the
            // same object after the upload.
            InRequest(() => new FileUpload().NewUpdateFile(false, 0, file, Posted(name, content, content.Length), 1));

            // The written file must hold exactly the posted bytes.
            Assert.Equal(content, System.IO.File.ReadAllBytes(Path.Combine(folder, name)));
            Assert.Equal(name, file.FileName);
            Assert.Equal("pdf", file.Properties["filetype"].Value);
            // 5000 bytes are recorded as size "5", in line with the "Size (KB)" caption.
            Assert.Equal("5", file.Properties["size"].Value);
            // The upload's row is found by the name and the slashed template path.
            int cubFile = Convert.ToInt32(Scalar("SELECT _CUB_FILES_Id FROM _CUB_FILES WHERE filename = @n AND templatepath = '/files006/'", "@n", name));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT inused FROM _CUB_FILES WHERE _CUB_FILES_Id = @i", "@i", cubFile)));
            Assert.Equal(1L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM _CUB_FILES_Object WHERE fk_CUB_FILES_Id = @i AND fk_obj_id = @o", "@i", cubFile, "@o", doc.Item2)));

            // into a template path whose folder is missing the file can't be written: the upload fails, and says so
            var lost = Document();
            // Changes only the TemplatePath value of the second document to a folder that is never
            // created.
            Scalar("UPDATE OBJ_PROP_VALUE SET [value] = '/missing006/' WHERE obj_id = @o AND [value] = '/files006/'", "@o", lost.Item2);
            var lostFile = LoadFile(lost.Item2);
            // ThrowsAny accepts any exception type, since only the failure matters here.
            Assert.ThrowsAny<Exception>(() => InRequest(() => new FileUpload().NewUpdateFile(false, 0, lostFile, Posted(name, content, content.Length), 1)));
            // A failed upload must leave no _CUB_FILES row.
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM _CUB_FILES WHERE filename = @n AND templatepath = '/missing006/'", "@n", name)));
        }

        [Fact]
        public void UploadIntoTheDatabaseStoreKeepsTheFilesBytes()
        {
            var doc = Document();
            // FileStore "1" sends the upload into the documentstore table instead of a folder.
            SetProperty(doc.Item2, "FileStore", "1");
            string name = "stored" + Guid.NewGuid().ToString("N").Substring(0, 6) + ".pdf";
            byte[] content = new byte[3000];
            new Random(7).NextBytes(content);

            var file = LoadFile(doc.Item2);
            InRequest(() => new FileUpload().NewUpdateFile(false, 0, file, Posted(name, content, content.Length), 1));

            // The bytes read back from the table must equal the posted bytes.
            Assert.Equal(content, (byte[])Scalar("SELECT fileobj FROM documentstore WHERE filename = @n", "@n", name));
        }

        [Fact]
        public void UploadOverTheSizeLimitStoresNothing()
        {
            var doc = Document();
            string name = "huge" + Guid.NewGuid().ToString("N").Substring(0, 6) + ".pdf";
            var file = LoadFile(doc.Item2);
            // The stream holds 10 bytes but claims 2000000. Nothing stored shows that the claimed
            // length alone is enough to reject the upload.
            InRequest(() => new FileUpload().NewUpdateFile(false, 0, file, Posted(name, new byte[10], 2000000), 1));

            Assert.False(System.IO.File.Exists(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "files006", name)));
            Assert.Equal(0L, Convert.ToInt64(Scalar("SELECT COUNT(*) FROM _CUB_FILES WHERE filename = @n", "@n", name)));
        }

        [Fact]
        public void ExecutableAndScriptTypesAreRefused()
        {
            var upload = new FileUpload();
            // Refused with or without the leading dot, and in upper case as well ("ASPX").
            Assert.False(upload.FileTypeTest(".exe"));
            Assert.False(upload.FileTypeTest("ASPX"));
            Assert.True(upload.FileTypeTest(".pdf"));
        }

        [Fact]
        public void RequestBodyIsReadWhole()
        {
            // 013 ReverseProxy / 024 SaveOrderHandler: Helper.ReadToEnd(context.Request.InputStream), past the first buffer
            byte[] body = new byte[10000];
            // A fixed seed gives the same 10000 bytes on each run.
            new Random(1).NextBytes(body);
            Assert.Equal(body, Helper.ReadToEnd(new MemoryStream(body)));
        }
    }
}
