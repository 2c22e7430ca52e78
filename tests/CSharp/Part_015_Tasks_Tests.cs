using System;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Net.Sockets;
using Xunit;
using static Tests.Site;
using static Tests.Part_015_Tests;

namespace Tests
{
    /// <summary>015's HotelJsonTransfer against an FTP server of this machine (pyftpdlib, started here), run through
    /// Scheduler.aspx?hourly=1 as Part_015_Tests runs it.</summary>
    public class Part_015_Tasks_Tests
    {
        /// <summary>A field of a list's master entry that HotelJsonImport fills from the hotel's property XmlInNode
        /// (without its prefix); XmlInReference marks the hotel's id.</summary>
        static int MapField(int master, string name, string reference = null)
        {
            int field = NewObj(name, 5, master);
            SetProperty(field, "XmlInNode", name);
            if (reference != null) SetProperty(field, "XmlInReference", reference);
            return field;
        }

        /// <summary>HotelJsonImport reads the hotel feed of the settings' URL (a file of the public site) into the web's
        /// list "verwaltung_objekte_culist": an entry per valid hotel from the list's master, its fields, its distance to
        /// the centre and its meeting rooms; a hotel without images is invalid and left out. The feed is archived.</summary>
        [Fact]
        public void HotelJsonImport_imports_the_hotels_of_the_feed_into_the_list()
        {
            string tag = Unique("h");
            string root = Path.Combine(Environment.GetEnvironmentVariable("CU_RUN") ?? "run", "sites", "root");
            System.IO.File.WriteAllText(Path.Combine(root, tag + ".json"), ("[{'id':1,'name':'Hotel Eins','typ':'hotel','latitude':47.1,'longitude':8.0,"
                + "'images':['@/x.jpg'],'tagungsraeume':[{'id':0,'name':'Saal'}]},{'id':2,'name':'Hotel Zwei','typ':'Hotel','latitude':47.0,"
                + "'longitude':8.0,'images':['@/y.jpg']},{'id':3,'name':'Ohne Bild','typ':'hotel'},{'id':4,'name':'Ohne Typ','images':['@/z.jpg']}]").Replace("'", "\"").Replace("@", BaseUrl));
            int web = NewObj("web015" + tag, 1, 1);
            int page = PageWithTask(web, "HotelJsonImport", null);
            int settings = NewObj("aloom-di-settings", 4, page);
            Field(settings, "aloom_di_url", BaseUrl + "/" + tag + ".json?ort=[ORT]");
            Field(settings, "aloom_di_city", tag);
            Field(settings, "aloom_di_latitude", "47");
            Field(settings, "aloom_di_longitude", "8");
            CheckBox(settings, "aloom_di_active", true);
            CheckBox(settings, "mice-access_di_active", false);
            int list = NewObj("verwaltung_objekte_culist", 7, web);
            int master = NewObj("master", 4, list, 1, 2);
            MapField(master, "ao_id", "id");
            foreach (var name in new[] { "ao_name", "ao_latitude", "ao_longitude" }) MapField(master, name);
            NewObj("ao_centre_entf", 5, master);
            NewObj("ao_images_img", 6, NewObj("master", 4, NewObj("ao_images", 7, master), 1, 2));
            MapField(NewObj("master", 4, NewObj("ao_tagungsraeume", 7, master), 1, 2), "ao_to_name");

            string log = RunScheduler(page);

            Assert.Contains("Invalid hotel 3", log);
            Assert.Contains("Invalid hotel 4", log);
            Func<string, string> values = name => Convert.ToString(Scalar("SELECT group_concat(v, ' ') FROM (SELECT COALESCE(l.[value], v.[value]) AS v "
                + "FROM OBJ_RELATIONS r INNER JOIN OBJ_RELATIONS f ON f.parent_obj_id = r.child_obj_id INNER JOIN OBJ o ON o.obj_id = f.child_obj_id AND o.objname = @n "
                + "INNER JOIN OBJ_PROP_VALUE v ON v.obj_id = o.obj_id AND v.obj_prop_field_id = 1 LEFT JOIN LONGTEXT l ON l.obj_prop_value_id = v.obj_prop_value_id "
                + "WHERE r.parent_obj_id = @l AND r.type = 1 ORDER BY r.child_obj_id)", "@n", name, "@l", list));
            Assert.Equal("Hotel Eins Hotel Zwei", values("ao_name"));
            Assert.Equal("11.1 0", values("ao_centre_entf").Replace(',', '.'));
            Assert.True(System.IO.File.Exists(Path.Combine(AppFolder("HotelExchange"), tag + ".json")));
        }

        /// <summary>The web's JSON data files go zipped into the FTP server's folder DataResourcePath, and the local zip
        /// is deleted again; the import service (setting ExternalServiceJsonExchange) is not set, so it is not called.</summary>
        [Fact]
        public void HotelJsonTransfer_uploads_the_zipped_json_files_by_FTP()
        {
            string tag = Guid.NewGuid().ToString("N").Substring(0, 6);
            string data = AppFolder("data015" + tag), root = Path.Combine(AppFolder("ftp015" + tag));
            Directory.CreateDirectory(Path.Combine(root, "json"));
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            using (var ftp = Process.Start(new ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -w -u cu -P cu -p " + port + " -d " + root) { UseShellExecute = false }))
            {
                try
                {
                    System.Threading.Thread.Sleep(2000);
                    int[] web = TransferWeb(tag, port);

                    string log = RunScheduler(PageWithTask(web[0], "HotelJsonTransfer", web[1].ToString()));

                    Assert.Contains("Ftp success file web015" + tag + "_", log);
                    Assert.Single(Directory.GetFiles(Path.Combine(root, "json"), "web015" + tag + "_*.zip"));
                    Assert.Empty(Directory.GetFiles(data, "*.zip"));
                }
                finally { ftp.Kill(); }
            }
        }
    }
}
