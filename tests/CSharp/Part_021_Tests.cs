using System;
using System.Configuration;
using System.Data.SqlClient;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Text.RegularExpressions;
using System.Threading;
using Renmenex.Utility;
using Renmenex.Utility.Pdf;
using WebSupergoo.ABCpdf8;
using Xunit;

namespace Tests
{
    /// <summary>021 Renmenex.Utility, called as its callers call it: the log files, the shared-key password
    /// encryption, the id-list guard, the page save of publishing, the PDF of a newsletter, the database logs.</summary>
    public class Part_021_Tests
    {
        static readonly string LogDir = ConfigurationManager.AppSettings["Renmenex.Utility.Log.Path"];

        static string ReadLog(string name)
        {
            string file = LogDir + name + ".log";
            return File.Exists(file) ? File.ReadAllText(file) : null;
        }

        [Fact]
        public void LogFileHoldsTheNewestEntryFirst()
        {
            File.Delete(LogDir + "ContentUpdate.XmlImportTask.log");
            // as 005 XmlImportTask logs its archive steps
            Assert.True(CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: start copy file a.xml"));
            Assert.True(CULog.__SaveAsFile("ContentUpdate.XmlImportTask", "Archive process: end copy file a.xml"));
            string log = ReadLog("ContentUpdate.XmlImportTask");
            Assert.True(log.IndexOf("end copy") < log.IndexOf("start copy"));
            Assert.Matches(@"^\d{4}-\d\d-\d\d \d\d:\d\d:\d\d\r?\nArchive process: end copy", log);

            // an XML bulk import logs its steps: a source file that can't be loaded (cut off while it was uploaded)
            // is logged, stays for the next run and is not archived, and the import reports the failure
            string dir = Path.Combine(LogDir, "bulkimport"), archive = Path.Combine(dir, "archive") + "/";
            Directory.CreateDirectory(dir);
            string source = Path.Combine(dir, "SearchKey_1.xml"), config = Path.Combine(dir, "bulkcopies.xml");
            File.Delete(archive + "SearchKey_1.xml");
            File.WriteAllText(source, "<SearchKeys><SearchKey><Keyword>pdf</Keyword><Url>/a.pdf</Url></SearchKey><SearchKey><Keyw");
            File.WriteAllText(config, "<BulkCopies><BulkCopy><LogFile>Renmenex.Utility.BulkCopy</LogFile><XsdFile></XsdFile>"
                + "<XmlSourceFile>" + source + "</XmlSourceFile><XmlSourceFileMask></XmlSourceFileMask><XmlArchivePath>" + archive
                + "</XmlArchivePath><XmlArchiveMoveTo>True</XmlArchiveMoveTo><XmlArchiveZip>False</XmlArchiveZip><DBConnection>DSN</DBConnection>"
                + "<DBTempTable>SearchKeyword_Temp</DBTempTable><DBStoredProcedure></DBStoredProcedure></BulkCopy></BulkCopies>");
            string message, error;
            Assert.False(CUXml.__SqlBulkCopyToDBTableByXml(config, out message, out error));
            Assert.NotEqual("", error);
            Assert.Contains("__SqlBulkCopyToDBTable: ", ReadLog("Renmenex.Utility.BulkCopy"));
            Assert.True(File.Exists(source));
            Assert.False(File.Exists(archive + "SearchKey_1.xml"));
        }

        [Fact]
        public void LoginLogIsWrittenWhenActivated()
        {
            // as 009 CULogin and 047 CUSessionState log through __SaveAsFileIfActivate (test.config activates it)
            File.Delete(LogDir + "Renmenex.GetFile.log");
            CULog.__SaveAsFileIfActivate("Renmenex.GetFile", "written");
            Assert.Contains("written", ReadLog("Renmenex.GetFile"));
        }

        [Fact]
        public void SharedKeyPasswordEncryptionIsRepeatableAndReversible()
        {
            // 001/009/048 store __Encrypt(password, shared key) and compare it with the encrypted input,
            // so the same input must give the same text; 029 DataController decrypts with the key.
            string stored = CUSecurity.__Encrypt("Geheim 123!", "SecurePagesLogin_SharedKey");
            Assert.NotEqual("Geheim 123!", stored);
            Assert.Equal(stored, CUSecurity.__Encrypt("Geheim 123!", "SecurePagesLogin_SharedKey"));
            Assert.NotEqual(stored, CUSecurity.__Encrypt("Geheim 123!", "another key"));
            Assert.Equal("Geheim 123!", CUSecurity.__Decrypt(stored, "SecurePagesLogin_SharedKey"));
            Assert.NotEqual("Geheim 123!", CUSecurity.__Decrypt(stored, "another key"));
            Assert.Equal("NULL", CUSecurity.__Encrypt(null, "SecurePagesLogin_SharedKey"));
        }

        [Fact]
        public void IdListKeepsOnlyWholeNumbers()
        {
            // 019 NLRegistration puts the result into "IN (...)"
            Assert.Equal("3,12", CUDBCheck.__IntArray("3, x,,12"));
            Assert.Equal("", CUDBCheck.__IntArray("1);DROP TABLE NL_CONTACT;--"));
        }

        // A one-request web server that answers with the given body.
        static string Serve(string body)
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            new Thread(() =>
            {
                using (TcpClient client = listener.AcceptTcpClient())
                using (NetworkStream stream = client.GetStream())
                {
                    var reader = new StreamReader(stream, Encoding.ASCII);
                    while (!string.IsNullOrEmpty(reader.ReadLine())) { }
                    byte[] content = Encoding.UTF8.GetBytes(body);
                    byte[] head = Encoding.ASCII.GetBytes("HTTP/1.1 200 OK\r\nContent-Type: text/xml; charset=utf-8\r\nContent-Length: " + content.Length + "\r\nConnection: close\r\n\r\n");
                    stream.Write(head, 0, head.Length);
                    stream.Write(content, 0, content.Length);
                }
                listener.Stop();
            }) { IsBackground = true }.Start();
            return "http://127.0.0.1:" + port + "/sitemap.aspx?obj=1";
        }

        [Fact]
        public void PublishedPageIsSavedTrimmedAndWithoutBom()
        {
            // as 005 Publish.ParseNSave calls it for an extension listed in PublishFileUTF8NoBom and
            // PublishFileTrimWhitespace
            string path = Path.Combine(LogDir, "publish", "sitemap.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            string message;
            Assert.True(CUWebPage.__SaveAsFile(Serve("\r\n  <?xml version=\"1.0\"?><urlset/>\r\n"), path, false, out message, true), message);
            Assert.Equal(Encoding.UTF8.GetBytes("<?xml version=\"1.0\"?><urlset/>"), File.ReadAllBytes(path));

            // the default: the page as it came, with the byte order mark
            Assert.True(CUWebPage.__SaveAsFile(Serve(" <p>x</p>"), path, true, out message, false), message);
            Assert.Equal(new byte[] { 0xEF, 0xBB, 0xBF, (byte)' ', (byte)'<' }, new ArraySegment<byte>(File.ReadAllBytes(path), 0, 5));

            // a page that can't be fetched is not saved, and the message says why
            File.Delete(path);
            Assert.False(CUWebPage.__SaveAsFile("http://127.0.0.1:1/nothing.aspx?obj=1", path, false, out message, true));
            Assert.StartsWith("Cant read website", message);
            Assert.False(File.Exists(path));
        }

        [Fact]
        public void NewsletterPdfIsWrittenFromHtml()
        {
            // as 005 Delivery and 019 nlpdf.aspx render a newsletter into a PDF file
            string dir = Path.Combine(LogDir, "pdf");
            File.Delete(Path.Combine(dir, "newsletter.pdf"));
            Assert.True(CUUtility.RenderPdfFromHtml("newsletter.pdf", dir, "<html><body><h1>Newsletter</h1><p>Hallo</p></body></html>"));
            byte[] pdf = File.ReadAllBytes(Path.Combine(dir, "newsletter.pdf"));
            Assert.Equal("%PDF", Encoding.ASCII.GetString(pdf, 0, 4));

            // a PDF with tags and a header on each page, measured in millimetres: the header sits above the content
            var settings = new PdfSettings { UnitType = UnitType.Millimeter, MarginTop = 20, MarginBottom = 20, MarginLeft = 15,
                MarginRight = 15, HeaderHeight = 10, AddTags = true, HeaderTemplate = "<p>Kopfzeile</p>" };
            pdf = PdfUtil.PdfForHtml("<html><body>" + new StringBuilder().Insert(0, "<p>Absatz</p>", 120) + "</body></html>", settings);
            MatchCollection headers = Regex.Matches(Encoding.ASCII.GetString(pdf), @"1 0 0 1 \S+ (\S+) Tm \(Kopfzeile\) Tj");
            Assert.True(headers.Count > 1);
            foreach (Match header in headers)
                Assert.InRange(double.Parse(header.Groups[1].Value, System.Globalization.CultureInfo.InvariantCulture), 842 - 20 * 72 / 25.4, 842);
        }

        [Fact]
        public void DownloadsAndRemovedTagsAreLoggedInTheDatabase()
        {
            // as 009 GetFile.aspx logs a secure download it refused (-1), and 005 ParseTagWhiteList a removed tag
            string message;
            Assert.True(CULog.__FileDeliverToDB(21, 0, 7, true, "/srv/files/secure/a.pdf", "secure/a.pdf", "secure/", "a.pdf", "pdf", (short)-1, out message), message);
            Assert.True(CULog.__Save_CUB_LoggingInfo("WYSIWYG", "Parse", "ContentUpdate.Utility", "ParseTagWhiteList", "Regex", "Utility.vb",
                "attr", "Parsed", "<script>x</script>", "x", "", "", "", 21, 22, "/page.aspx", 7));
            using (var connection = new SqlConnection(Site.Dsn))
            {
                connection.Open();
                var command = new SqlCommand("SELECT TOP 1 Status, FileName, fk_contact_id FROM _CUB_Files_Log WHERE fk_obj_id = 21 ORDER BY _CUB_Files_Log_id DESC", connection);
                using (SqlDataReader reader = command.ExecuteReader())
                {
                    Assert.True(reader.Read());
                    Assert.Equal(-1, Convert.ToInt32(reader["Status"]));
                    Assert.Equal("a.pdf", reader["FileName"]);
                    Assert.Equal(7, Convert.ToInt32(reader["fk_contact_id"]));
                }
                command = new SqlCommand("SELECT TOP 1 Value1 FROM _CUB_LoggingInfo WHERE fk_page_id = 22 ORDER BY _CUB_LoggingInfo_id DESC", connection);
                Assert.Equal("<script>x</script>", command.ExecuteScalar());

                // a monitoring entry of a database error, whose number is 50000 or more
                Assert.True(CUMonitoring.__WriteToDb(Site.Dsn, "Import", "Contacts", 21, "run 7", "", "", "", 50001, "Contact list is locked", out message), message);
                command = new SqlCommand("SELECT TOP 1 ErrorId FROM _CUB_Monitoring WHERE KeyId = 21 ORDER BY _CUB_Monitoring_id DESC", connection);
                Assert.Equal(50001, Convert.ToInt32(command.ExecuteScalar()));
            }
        }
    }
}
