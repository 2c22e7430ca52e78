// Stand-in for EnterpriseDT.Net.Ftp (edtFTPnet: FTPConnection, ExFTPConnection, SecureFTPConnection), which no
// package registry serves. Written from this project's callers, with only the members they use. FTP and FTPS
// go through the served FluentFTP package, SFTP through the served SSH.NET package. Remote paths may be given
// with backslashes, as the callers build them; they are sent with forward slashes.
using System;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using FluentFTP;
using Renci.SshNet;

namespace EnterpriseDT.Net.Ftp
{
    public enum FTPConnectMode { ACTIVE = 0, PASV = 1, ACTV = ACTIVE }

    public enum FTPTransferType { ASCII = 0, BINARY = 1 }

    // The integer that a web's "FtpEncryptionMode" property holds: 0 is plain FTP.
    public enum FileTransferProtocol { FTP = 0, FTPSExplicit = 1, FTPSImplicit = 2, SFTP = 3 }

    public enum SecureFTPServerValidationType { None = 0, Automatic = 1 }

    public class FTPException : Exception
    {
        public FTPException(string message) : base(message) { }
        public FTPException(string message, Exception inner) : base(message, inner) { }
    }

    // The connection to the server (the control channel) broke during a command.
    public class ControlChannelIOException : IOException
    {
        public ControlChannelIOException(string message, Exception inner) : base(message, inner) { }
    }

    // One entry of a remote directory listing.
    public class FTPFile
    {
        public FTPFile(string name, bool dir) { Name = name; Dir = dir; }
        public string Name { get; private set; }
        public bool Dir { get; private set; }
    }

    public class FTPConnection : IDisposable
    {
        private FtpClient ftp;
        private SftpClient sftp;

        public string ServerAddress { get; set; }
        public int ServerPort { get; set; }
        public string UserName { get; set; }
        public string Password { get; set; }
        public FTPConnectMode ConnectMode { get; set; }
        /// <summary>
        /// TransferType is stored but never read, so every transfer in this stub is binary; the
        /// library sends files in ASCII mode with line endings converted when this is set to ASCII.
        /// </summary>
        public FTPTransferType TransferType { get; set; }
        public bool StrictReturnCodes { get; set; }
        public bool EventsEnabled { get; set; }
        public Encoding CommandEncoding { get; set; }

        // Before Connect, the directory to change to once connected; after it, the current one.
        private string serverDirectory;
        public string ServerDirectory
        {
            get
            {
                if (ftp != null && ftp.IsConnected) return ftp.GetWorkingDirectory();
                if (sftp != null && sftp.IsConnected) return sftp.WorkingDirectory;
                return serverDirectory;
            }
            set
            {
                serverDirectory = value;
                if (IsConnected && !string.IsNullOrEmpty(value)) ChangeWorkingDirectory(value);
            }
        }

        public FTPConnection()
        {
            ConnectMode = FTPConnectMode.PASV;
            TransferType = FTPTransferType.BINARY;
        }

        internal virtual FileTransferProtocol UsedProtocol { get { return FileTransferProtocol.FTP; } }
        internal virtual bool ValidateServer { get { return false; } }

        public bool IsConnected
        {
            get { return (ftp != null && ftp.IsConnected) || (sftp != null && sftp.IsConnected); }
        }

        public void Connect()
        {
            if (string.IsNullOrEmpty(ServerAddress)) throw new FTPException("ServerAddress is not set");
            FileTransferProtocol protocol = UsedProtocol;
            if (protocol == FileTransferProtocol.SFTP)
            {
                sftp = new SftpClient(ServerAddress, ServerPort > 0 ? ServerPort : 22, UserName ?? "", Password ?? "");
                sftp.Connect();
            }
            else
            {
                ftp = new FtpClient();
                ftp.Host = ServerAddress;
                if (ServerPort > 0) ftp.Port = ServerPort;
                ftp.Credentials = new NetworkCredential(UserName ?? "anonymous", Password ?? "");
                if (CommandEncoding != null) ftp.Encoding = CommandEncoding;
                ftp.Config.DataConnectionType = ConnectMode == FTPConnectMode.ACTIVE
                    ? FtpDataConnectionType.AutoActive : FtpDataConnectionType.AutoPassive;
                ftp.Config.EncryptionMode = protocol == FileTransferProtocol.FTPSExplicit ? FtpEncryptionMode.Explicit
                    : protocol == FileTransferProtocol.FTPSImplicit ? FtpEncryptionMode.Implicit : FtpEncryptionMode.None;
                ftp.Config.ValidateAnyCertificate = !ValidateServer;
                ftp.Connect();
            }
            if (!string.IsNullOrEmpty(serverDirectory)) ChangeWorkingDirectory(serverDirectory);
        }

        private static string P(string remotePath)
        {
            return remotePath == null ? null : remotePath.Replace('\\', '/');
        }

        private void CheckConnected()
        {
            if (!IsConnected) throw new FTPException("The FTP client has not yet connected to the server");
        }

        // Runs a command; a broken connection surfaces as ControlChannelIOException.
        private T Command<T>(Func<T> command)
        {
            CheckConnected();
            try { return command(); }
            catch (IOException ex) { throw new ControlChannelIOException(ex.Message, ex); }
            catch (System.Net.Sockets.SocketException ex) { throw new ControlChannelIOException(ex.Message, ex); }
            catch (Renci.SshNet.Common.SshConnectionException ex) { throw new ControlChannelIOException(ex.Message, ex); }
        }

        public void Close()
        {
            Close(false);
        }

        // abruptly: drop the connection without the QUIT exchange.
        public void Close(bool abruptly)
        {
            if (ftp != null)
            {
                try { if (!abruptly && ftp.IsConnected) ftp.Disconnect(); }
                finally { ftp.Dispose(); ftp = null; }
            }
            if (sftp != null)
            {
                try { if (sftp.IsConnected) sftp.Disconnect(); }
                finally { sftp.Dispose(); sftp = null; }
            }
        }

        public void Dispose()
        {
            Close(true);
        }

        public bool ChangeWorkingDirectory(string dir)
        {
            return Command(() =>
            {
                if (sftp != null) sftp.ChangeDirectory(P(dir)); else ftp.SetWorkingDirectory(P(dir));
                return true;
            });
        }

        public bool DirectoryExists(string dir)
        {
            return Command(() => sftp != null ? sftp.Exists(P(dir)) && sftp.GetAttributes(P(dir)).IsDirectory : ftp.DirectoryExists(P(dir)));
        }

        public void CreateDirectory(string dir)
        {
            Command(() =>
            {
                if (sftp != null) sftp.CreateDirectory(P(dir)); else ftp.CreateDirectory(P(dir), false);
                return true;
            });
        }

        public void DeleteDirectory(string dir)
        {
            CheckConnected();
            if (sftp != null) sftp.DeleteDirectory(P(dir)); else ftp.DeleteDirectory(P(dir));
        }

        public bool Exists(string remoteFile)
        {
            CheckConnected();
            if (sftp != null) return sftp.Exists(P(remoteFile));
            return ftp.FileExists(P(remoteFile));
        }

        public bool DeleteFile(string remoteFile)
        {
            CheckConnected();
            if (sftp != null) sftp.DeleteFile(P(remoteFile)); else ftp.DeleteFile(P(remoteFile));
            return true;
        }

        public bool RenameFile(string from, string to)
        {
            CheckConnected();
            if (sftp != null) sftp.RenameFile(P(from), P(to)); else ftp.Rename(P(from), P(to));
            return true;
        }

        // Names of the files in the current directory.
        public string[] GetFiles()
        {
            return GetFileInfos().Select(f => f.Name).ToArray();
        }

        public FTPFile[] GetFileInfos()
        {
            return GetFileInfos(null);
        }

        public FTPFile[] GetFileInfos(string dir)
        {
            CheckConnected();
            if (sftp != null)
                return sftp.ListDirectory(string.IsNullOrEmpty(dir) ? "." : P(dir))
                    .Where(e => e.Name != "." && e.Name != "..")
                    .Select(e => new FTPFile(e.Name, e.IsDirectory)).ToArray();
            FtpListItem[] items = string.IsNullOrEmpty(dir) ? ftp.GetListing() : ftp.GetListing(P(dir));
            return items.Select(i => new FTPFile(i.Name, i.Type == FtpObjectType.Directory)).ToArray();
        }

        public void UploadFile(string localPath, string remoteFile)
        {
            UploadFile(localPath, remoteFile, false);
        }

        public void UploadFile(string localPath, string remoteFile, bool append)
        {
            using (FileStream fs = File.OpenRead(localPath))
                UploadStream(fs, remoteFile, append);
        }

        public void UploadByteArray(byte[] bytes, string remoteFile)
        {
            UploadByteArray(bytes, remoteFile, false);
        }

        public void UploadByteArray(byte[] bytes, string remoteFile, bool append)
        {
            using (MemoryStream ms = new MemoryStream(bytes ?? new byte[0]))
                UploadStream(ms, remoteFile, append);
        }

        private void UploadStream(Stream data, string remoteFile, bool append)
        {
            CheckConnected();
            if (sftp != null)
            {
                if (append)
                    using (Stream s = sftp.Open(P(remoteFile), FileMode.Append, FileAccess.Write)) data.CopyTo(s);
                else
                    sftp.UploadFile(data, P(remoteFile), true);
                return;
            }
            FtpStatus status = ftp.UploadStream(data, P(remoteFile), append ? FtpRemoteExists.AddToEnd : FtpRemoteExists.Overwrite, false, null);
            if (status == FtpStatus.Failed) throw new FTPException("Upload of " + remoteFile + " failed");
        }

        public void DownloadFile(string localPath, string remoteFile)
        {
            File.WriteAllBytes(localPath, DownloadByteArray(remoteFile));
        }

        public byte[] DownloadByteArray(string remoteFile)
        {
            CheckConnected();
            if (sftp != null)
            {
                using (MemoryStream ms = new MemoryStream())
                {
                    sftp.DownloadFile(P(remoteFile), ms);
                    return ms.ToArray();
                }
            }
            byte[] bytes;
            if (!ftp.DownloadBytes(out bytes, P(remoteFile), 0, null, 0))
                throw new FTPException("Download of " + remoteFile + " failed");
            return bytes;
        }
    }

    public class ExFTPConnection : FTPConnection
    {
    }

    // The secure variant: Protocol picks FTP, FTPS (explicit or implicit) or SFTP.
    public class SecureFTPConnection : ExFTPConnection
    {
        public FileTransferProtocol Protocol { get; set; }
        public SecureFTPServerValidationType ServerValidation { get; set; }
        public bool AutoSecure { get; set; }
        public string LicenseOwner { get; set; }
        public string LicenseKey { get; set; }

        internal override FileTransferProtocol UsedProtocol { get { return Protocol; } }
        internal override bool ValidateServer { get { return ServerValidation != SecureFTPServerValidationType.None; } }
    }
}
