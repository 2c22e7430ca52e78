using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Xunit;
using static Tests.Site;

namespace Tests
{
    /// <summary>015's workflow tasks, registered in the seed ("RenmenexContentUpdate015.dll;..."), run by 005's engine
    /// through 013's Scheduler.aspx?hourly=1 after the administrator's login (they map their folders in the request), on
    /// the started applications: each runs up to its outside host (the hotel feed, the FTP server), which is not there.</summary>
    public class Part_015_Tests
    {
        /// <summary>A text field: its Value holds the text in LONGTEXT, as a saved field's does.</summary>
        internal static void Field(int container, string name, string value)
        {
            SetProperty(NewObj(name, 5, container), "Value", "LongText");
            Scalar("INSERT INTO LONGTEXT (obj_prop_value_id, [value]) VALUES ((SELECT MAX(obj_prop_value_id) FROM OBJ_PROP_VALUE), @v)", "@v", value);
        }

        internal static void CheckBox(int container, string name, bool isChecked)
        {
            int field = NewObj(name, 5, container);
            SetProperty(field, "wysiwyg", "2");
            SetProperty(field, "Options", "1");
            SetProperty(field, "Value", isChecked ? "1" : "");
        }

        /// <summary>A loopback port that nothing listens on.</summary>
        static int ClosedPort()
        {
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            return port;
        }

        /// <summary>A page under parent whose hourly workflow runs Start, the task and End, waiting at Start.</summary>
        internal static int PageWithTask(int parent, string taskName, string value1)
        {
            int page = NewObj("wf015", 3, parent);
            int wf = NewId("INSERT INTO WORKFLOW (name, hourly, active) VALUES ('Hotels015' || (SELECT COUNT(*) FROM WORKFLOW), 1, 1)");
            int end = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 99, 3, 'End', 0)", "@w", wf);
            int task = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0, Param1value) " +
                             "SELECT @w, task_id, 2, @t, @n, @v FROM TASK WHERE taskname = @t", "@w", wf, "@t", taskName, "@n", end, "@v", value1);
            int start = NewId("INSERT INTO WORKFLOW_TASK (workflow_id, task_id, stepnr, caption, connector0) VALUES (@w, 0, 1, 'Start', @n)", "@w", wf, "@n", task);
            Scalar("INSERT INTO OBJ_WORKFLOW (obj_id, workflow_id, event_id, role_id, language_id, active, nexttaskid, Executable) VALUES (@o, @w, 1, -1, 0, 1, @s, 1)",
                   "@o", page, "@w", wf, "@s", start);
            return page;
        }

        internal static string RunScheduler(int page)
        {
            string run = Html(Admin().GetAsync(Part_017_Tests.Tool + "Scheduler.aspx?hourly=1").Result);
            Assert.Contains("objid:" + page + " ", run);
            return Convert.ToString(Scalar("SELECT group_concat(d.info, '|') FROM WORKFLOWINFO i INNER JOIN WORKFLOWINFO_DETAIL d ON d.fk_workflowInfo_id = i.workflowInfo_id WHERE i.obj_id = @o", "@o", page));
        }

        internal static string AppFolder(string name)
        {
            return Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "ContentUpdate", name);
        }

        /// <summary>HotelJsonImport with the JSON feed active: the placeholders of the feed's URL are filled in; the feed
        /// does not answer, so nothing is parsed ("invalid data"): no entry is touched and no archive is written.</summary>
        [Fact]
        public void HotelJsonImport_with_a_feed_that_does_not_answer_imports_nothing()
        {
            string city = "Ort" + Guid.NewGuid().ToString("N").Substring(0, 6);
            int port = ClosedPort();
            int page = PageWithTask(3, "HotelJsonImport", null);
            int settings = NewObj("aloom-di-settings", 4, page);
            Field(settings, "aloom_di_url", "http://127.0.0.1:" + port + "/hotels?key=[KEY]&amp;ort=[ORT]");
            Field(settings, "aloom_di_key", "K015");
            Field(settings, "aloom_di_city", city);
            CheckBox(settings, "aloom_di_active", true);
            CheckBox(settings, "mice-access_di_active", false);

            string log = RunScheduler(page);

            Assert.Contains("ImportHotelFromWebService Aloom", log);
            Assert.Contains("Service URL: http://127.0.0.1:" + port + "/hotels?key=K015&ort=" + city, log);
            Assert.Contains("invalid data", log);
            Assert.DoesNotContain("MiceAccess", log);
            Assert.Contains("End HotelJsonImport", log);
            Assert.False(System.IO.File.Exists(Path.Combine(AppFolder("HotelExchange"), city + ".json")));
        }

        /// <summary>A web "web015tag" whose JSON data folder data015tag holds hotels.json and whose FTP server is this
        /// machine's port (user cu): the web and its hotel list.</summary>
        internal static int[] TransferWeb(string tag, int port)
        {
            string data = AppFolder("data015" + tag);
            Directory.CreateDirectory(data);
            System.IO.File.WriteAllText(Path.Combine(data, "hotels.json"), "[]");
            int web = NewObj("web015" + tag, 1, 1);
            SetProperty(web, "DataResourceLocalPath", "/data015" + tag);
            SetProperty(web, "DataResourcePath", "json");
            SetProperty(web, "FTPServer", "127.0.0.1:" + port);
            SetProperty(web, "FTPUser", "cu");
            SetProperty(web, "FTPPassword", "cu");
            return new[] { web, NewObj("hotels", 7, web) };
        }

        /// <summary>HotelJsonTransfer zips the web's JSON data files and uploads the zip by FTP; the server does not
        /// answer, so the upload fails, the import service is not called and the zip is deleted again.</summary>
        [Fact]
        public void HotelJsonTransfer_with_an_FTP_server_that_does_not_answer_deletes_the_zip()
        {
            string tag = Guid.NewGuid().ToString("N").Substring(0, 6);
            string data = AppFolder("data015" + tag);
            int[] web = TransferWeb(tag, ClosedPort());
            int list = web[1];
            int page = PageWithTask(web[0], "HotelJsonTransfer", list.ToString());

            string log = RunScheduler(page);

            Assert.Contains("Start task HotelJsonTransfer for listId " + list, log);
            Assert.Contains("Ftp fail file web015" + tag + "_", log);
            Assert.DoesNotContain("TriggerExternalServiceJsonExchange", log);
            Assert.Contains("Delete file", log);
            Assert.Empty(Directory.GetFiles(data, "*.zip"));
            Assert.True(System.IO.File.Exists(Path.Combine(data, "hotels.json")));
        }
    }
}
