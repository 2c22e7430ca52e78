// Stand-in for System.Net.FtpClient, the library that became FluentFTP; no registry serves it under the old
// name. Only the members this project calls, handing on to the served FluentFTP package.
using System;
using System.Net;

namespace System.Net.FtpClient
{
    public class FtpClient : IDisposable
    {
        private readonly FluentFTP.FtpClient client = new FluentFTP.FtpClient();

        public string Host
        {
            get { return client.Host; }
            set { client.Host = value; }
        }

        public NetworkCredential Credentials
        {
            get { return client.Credentials; }
            set { client.Credentials = value; }
        }

        public void Connect()
        {
            client.Connect();
        }

        public bool DirectoryExists(string path)
        {
            return client.DirectoryExists(path);
        }

        // force: create the missing parents too.
        public void CreateDirectory(string path, bool force)
        {
            client.CreateDirectory(path, force);
        }

        public void Dispose()
        {
            client.Dispose();
        }
    }
}
