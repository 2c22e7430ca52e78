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
        /// <summary>The web's JSON data files go zipped into the FTP server's folder DataResourcePath, and the local zip
        /// is deleted again; the import service (setting ExternalServiceJsonExchange) is not set, so it is not called.</summary>
        [Fact]
        public void HotelJsonTransfer_uploads_the_zipped_json_files_by_FTP()
        {
            string tag = Guid.NewGuid().ToString("N").Substring(0, 6);
            string data = AppFolder("data015" + tag), root = Path.Combine(AppFolder("ftp015" + tag));
            Directory.CreateDirectory(data);
            Directory.CreateDirectory(Path.Combine(root, "json"));
            System.IO.File.WriteAllText(Path.Combine(data, "hotels.json"), "[]");
            var listener = new TcpListener(IPAddress.Loopback, 0);
            listener.Start();
            int port = ((IPEndPoint)listener.LocalEndpoint).Port;
            listener.Stop();
            using (var ftp = Process.Start(new ProcessStartInfo("/usr/bin/python3", "-m pyftpdlib -i 127.0.0.1 -w -u cu -P cu -p " + port + " -d " + root) { UseShellExecute = false }))
            {
                try
                {
                    System.Threading.Thread.Sleep(2000);
                    int web = NewObj("web015" + tag, 1, 1);
                    SetProperty(web, "DataResourceLocalPath", "/data015" + tag);
                    SetProperty(web, "DataResourcePath", "json");
                    SetProperty(web, "FTPServer", "127.0.0.1:" + port);
                    SetProperty(web, "FTPUser", "cu");
                    SetProperty(web, "FTPPassword", "cu");
                    int list = NewObj("hotels", 7, web);

                    string log = RunScheduler(PageWithTask(web, "HotelJsonTransfer", list.ToString()));

                    Assert.Contains("Ftp success file web015" + tag + "_", log);
                    Assert.Single(Directory.GetFiles(Path.Combine(root, "json"), "web015" + tag + "_*.zip"));
                    Assert.Empty(Directory.GetFiles(data, "*.zip"));
                }
                finally { ftp.Kill(); }
            }
        }
    }
}
