/*
 * Zips the .json files in a site's local resource folder, uploads the archive over FTP and, after
 * a successful upload, requests an external service URL. OnStart drives the steps for the list
 * named by the task, then deletes the local zip. TransferFile loads settings into instance fields
 * through InitFtpSetting, opens the shared ftp connection when none exists, ensures the remote
 * folder through CreateHierarchy, uploads, and closes in a finally block, so these methods all
 * work through that one shared field.
 */
using EnterpriseDT.Net.Ftp;
using Renmenex.ContentUpdate.models;
using Ionic.Zip;
using Newtonsoft.Json;
using System;
using System.IO;
using System.Net;
using System.Web;

namespace Renmenex.ContentUpdate {
    public class HotelJsonTransfer : ProcessBase {
        private string ftpServer;
        private string ftpUser;
        private string ftpPwd;
        private string ftpMode;
        /// <summary>
        /// Shared by TransferFile, CreateHierarchy, ResetFTPConnection and CloseFtpConnection; null
        /// until OpenFtpConnection assigns it, and set back to null only when CloseFtpConnection
        /// finds it connected.
        /// </summary>
        private SecureFTPConnection ftp;

        /// <summary>
        /// Always Main here, so InitFtpSetting reads only the unsuffixed FTP properties; the
        /// Alternative branch is reached only if this field changes.
        /// </summary>
        private FTPServerOption SelectedFTPServer = FTPServerOption.Main;
        private int ftpEncryptionMode = 0;

        /// <summary>
        /// Task.Value1 must parse to a positive list id; an empty or non-numeric value gives 0, and
        /// the task then only writes its start and end messages.
        /// </summary>
        public override void OnStart() {
            int listId = 0;
            int.TryParse(Task.Value1, out listId);
            WriteMessage(string.Format("Start task HotelJsonTransfer for listId {0}", listId));

            if (listId > 0) {
                Obj list = new Obj(listId);
                foreach (Container container in list.Containers) {
                    container.Events["save"].Workflow.Start();
                }

                Web web = list.Web;
                // An empty DataResourceLocalPath ends the task here, with no zip, upload or
                // service call.
                string resFolder = web.Properties["DataResourceLocalPath"].Value;
                if (!string.IsNullOrEmpty(resFolder)) {
                    // Leading slashes are trimmed and '~/' is prefixed so MapPath resolves under
                    // the application root, e.g. '/data/json' becomes '~/data/json'; MapPath needs
                    // HttpContext.Current.
                    string resVirtualFolder = string.Format("~/{0}", resFolder.TrimStart("/".ToCharArray()));
                    // The name is ObjName, an underscore, a 14-digit timestamp with the hour in
                    // 12-hour form, and .zip; two runs in the same second get the same name.
                    string zipName = string.Format("{0}_{1:yyyyMMddhhmmss}{2}", web.ObjName, DateTime.Now, ".zip");
                    string resPhysicalFolder = HttpContext.Current.Server.MapPath(resVirtualFolder);
                    if (!Directory.Exists(resPhysicalFolder)) {
                        Directory.CreateDirectory(resPhysicalFolder);
                    }
                    // The zip is written into the folder it is built from; the .json filter in
                    // ZipFolder keeps any .zip there out of the archive.
                    string zipFile = Path.Combine(resPhysicalFolder, zipName);

                    // False when the folder is gone or zipping throws; then nothing is uploaded or
                    // deleted here.
                    if (ZipFolder(resPhysicalFolder, zipFile, ".json")) {
                        string resTransferPath = web.Properties["DataResourcePath"].Value;
                        if (!string.IsNullOrEmpty(resTransferPath)) {
                            // Joins FtpPath and the trimmed DataResourcePath with a slash, then
                            // collapses doubled slashes, e.g. '/root/' and '/hotels' give
                            // '/root//hotels', then '/root/hotels'.
                            string path = string.Format("{0}/{1}", web.FtpPath, resTransferPath.TrimStart("/".ToCharArray())).Replace("//", "/");
                            bool uploaded = false;
                            // Any exception from the transfer is logged as a failure and leaves
                            // uploaded false, so the external service is not called.
                            try {
                                uploaded = TransferFile(web, zipFile, path, zipName);
                                if (uploaded)
                                    WriteMessage(string.Format("Ftp success file {0} to {1}", zipName, path));
                                else
                                    WriteMessage(string.Format("Ftp fail file {0} to {1}", zipName, path));
                            }
                            catch (Exception ex) {
                                WriteMessage(string.Format("Ftp fail file {0} to {1}", zipName, path));
                            }
                            if (uploaded) {
                                TriggerExternalServiceJsonExchange(web);
                            }
                        }

                        // The local zip is removed after every attempt, successful or not, and
                        // also when DataResourcePath is empty; the .json files stay in place.
                        if (System.IO.File.Exists(zipFile)) {
                            WriteMessage(string.Format("Delete file {0} ", zipFile));
                            System.IO.File.Delete(zipFile);
                        }
                    }
                }
            }

            WriteMessage(string.Format("End task HotelJsonTransfer for listId {0}", listId));
        }

        /// <summary>
        /// A setting starting with 'http' in any case is the full URL; otherwise LiveServer,
        /// LivePath and the setting are joined with no separator added. The response body is not
        /// used, and request errors are logged, not rethrown.
        /// </summary>
        private void TriggerExternalServiceJsonExchange(Web webObj) {
            WriteMessage("Excute TriggerExternalServiceJsonExchange ");
            var webClient = new WebClient();
            string serviceUrl = Utility.GetSettingValue("ExternalServiceJsonExchange");
            string url = null;
            if (serviceUrl.StartsWith("http", StringComparison.OrdinalIgnoreCase)) {
                url = serviceUrl;
            }
            else {
                url = string.Format("{0}{1}{2}", webObj.LiveServer, webObj.LivePath, serviceUrl);
            }
            WriteMessage(string.Format("Url external service: {0}", url));
            try {
                webClient.DownloadString(url);
            }
            catch (Exception ex) {
                WriteMessage(string.Format("Transfer Resource Trigger external service Error: {0}", ex.Message));
            }
        }

        /// <summary>
        /// Copies the unsuffixed or the '2'-suffixed property set into the connection fields and
        /// returns true, or returns false, leaving the fields as they were, when that set's server
        /// property is empty.
        /// </summary>
        private bool InitFtpSetting(Web web) {
            if (SelectedFTPServer == FTPServerOption.Main) {
                if (!string.IsNullOrEmpty(web.Properties["FTPServer"].Value)) {
                    ftpServer = web.Properties["FTPServer"].Value;
                    ftpUser = web.Properties["FTPUser"].Value;
                    ftpPwd = web.Properties["FTPPassword"].Value;
                    ftpMode = web.Properties["FtpConnectionMode"].Value;
                    int.TryParse(web.Properties["FtpEncryptionMode"].Value, out ftpEncryptionMode);
                    return true;
                }
            }
            else if (SelectedFTPServer == FTPServerOption.Alternative) {
                if (!string.IsNullOrEmpty(web.Properties["FTPServer2"].Value)) {
                    ftpServer = web.Properties["FTPServer2"].Value;
                    ftpUser = web.Properties["FTPUser2"].Value;
                    ftpPwd = web.Properties["FTPPassword2"].Value;
                    ftpMode = web.Properties["FtpConnectionMode2"].Value;
                    int.TryParse(web.Properties["FtpEncryptionMode2"].Value, out ftpEncryptionMode);
                    return true;
                }
            }
            return false;
        }

        public bool OpenFtpConnection(string server, string user, string password, string connectionMode, int encryptionMode) {
            return OpenSecureFtpConnection(server, user, password, connectionMode, encryptionMode, ref ftp);
        }

        private bool TransferFile(Web web, string sourcePath, string targetPath, string fileName) {
            var result = false;

            // Only 'FTP' loads settings; for other protocols, or when InitFtpSetting returns
            // false, the code below still runs with whatever the fields hold.
            switch (web.TransferProtocol) {
                case "FTP":
                    result = InitFtpSetting(web);
                    break;
                default:
                    break;
            }

            WriteMessage("Start transfer file " + fileName);
            if (!System.IO.File.Exists(sourcePath)) {
                WriteMessage("Cannot find file " + fileName);
                return false;
            }
            else {
                if (ftp == null) {
                    OpenFtpConnection(ftpServer, ftpUser, ftpPwd, ftpMode, ftpEncryptionMode);
                }
                if (ftp != null && !ftp.IsConnected) {
                    WriteMessage("Open Connection to " + ftpServer + " " + ftpUser);
                    ftp.Connect();
                }

                #region set dir
                // Changing into the whole path is tried first, then CreateHierarchy. A dropped
                // control channel gets one reconnect and retry through ResetFTPConnection; other
                // errors are only logged, and the upload is still attempted.
                if (!string.IsNullOrEmpty(targetPath)) {
                    try {
                        ftp.ChangeWorkingDirectory(targetPath);
                    }
                    catch {
                        try {
                            CreateHierarchy(targetPath, ftpUser);
                        }
                        catch (ControlChannelIOException ex) {
                            ResetFTPConnection(targetPath);
                        }
                        catch (Exception ex) {
                            WriteMessageDebug("****** Error at TransferFile/CreateHierarchy ********");
                            WriteMessageDebug("targetPath:" + targetPath);
                            WriteMessageDebug("Message:" + ex.ToString());
                            WriteMessageDebug("***********************************************");
                        }
                    }
                }
                #endregion

                #region upload file
                try {
                    if (!string.IsNullOrEmpty(targetPath)) {
                        // Builds an absolute remote name, e.g. '/root/hotels' and 'site.zip' give
                        // '//root/hotels/site.zip', then '/root/hotels/site.zip'; with no target
                        // path the bare name goes to the current directory.
                        fileName = string.Format("/{0}/{1}", targetPath, fileName).Replace("//", "/");
                    }
                    ftp.UploadFile(sourcePath, fileName);

                    WriteMessage("Transfer file " + fileName + " success");
                    return true;
                }
                catch (Exception ex) {
                    WriteMessageDebug("Error happen at the [HotelExchange - HotelJsonTransfer.cs] when TransferFile " + fileName + " function:" + ex.Message);
                    ftp.Close();
                    return false;
                }
                finally {
                    CloseFtpConnection();
                }
                #endregion
            }
        }

        /// <summary>
        /// Closes and reconnects the same connection object, then retries building the path once;
        /// errors are logged, not rethrown, so TransferFile proceeds to the upload.
        /// </summary>
        private void ResetFTPConnection(string targetPath) {
            try {
                WriteMessage("***********************************************");
                WriteMessage("Reset connection");
                ftp.Close();
                ftp.Connect();
                CreateHierarchy(targetPath, ftpUser);
            }
            catch (Exception ex) {
                WriteMessage("****** Error at ResetFTPConnection / CreateHierarchy ********");
                WriteMessage("targetPath:" + targetPath);
                WriteMessage("Message:" + ex.ToString());
                WriteMessage("***********************************************");
            }
        }

        /// <summary>
        /// Enters '/a', then '/a/b' and so on, creating each level it cannot enter; empty segments
        /// are skipped, so '/root//hotels' visits '/root' then '/root/hotels'. When creating fails,
        /// the three-argument overload runs and the original error is still rethrown afterwards.
        /// </summary>
        private void CreateHierarchy(string targetPath, string ftpUserName) {
            var dirs = targetPath.Split(Convert.ToChar("/"));
            var curDir = "";
            foreach (var d in dirs) {
                if (d.Trim().Length == 0) {
                    continue;
                }
                try {
                    curDir = curDir + "/" + d;
                    ftp.ChangeWorkingDirectory(curDir);
                }
                catch {
                    try {

                        WriteMessage("Try to create folder because it not found: " + curDir);
                        ftp.CreateDirectory(curDir);
                        ftp.ChangeWorkingDirectory(curDir);
                    }
                    catch (Exception ex) {
                        WriteMessageDebug("Cannot create, error: " + ex.Message);
                        WriteMessageDebug("Try to create in alternative way");
                        CreateHierarchy(targetPath, ftpUserName, true);
                        throw ex;
                    }
                }
            }
        }

        /// <summary>
        /// Same walk, but segments equal to 'home' or the FTP user name (case-sensitive) are only
        /// appended, never entered or created; for '/home/user/data' only the full path is checked
        /// and created.
        /// </summary>
        private void CreateHierarchy(string targetPath, string ftpUserName, bool ignoreHome) {
            var dirs = targetPath.Split(Convert.ToChar("/"));
            var curDir = "";
            foreach (var d in dirs) {
                if (d.Trim().Length == 0) {
                    continue;
                }
                try {
                    curDir = curDir + "/" + d;
                    if (d == "home" | d == ftpUserName) {
                        continue;
                    }
                    ftp.ChangeWorkingDirectory(curDir);
                }
                catch {
                    try {
                        WriteMessageDebug("Try to create folder because it not found: " + curDir);
                        ftp.CreateDirectory(curDir);
                        ftp.ChangeWorkingDirectory(curDir);
                    }
                    catch (Exception ex) {
                        throw ex;
                    }
                }
            }
        }

        /// <summary>
        /// Only a connected instance is disposed and cleared; a disconnected one stays in the
        /// field, so the next TransferFile reuses it and calls Connect. Errors are logged and
        /// swallowed.
        /// </summary>
        protected void CloseFtpConnection() {
            try {
                if (ftp != null && ftp.IsConnected) {
                    ftp.Close(true);
                    ftp.Dispose();
                    ftp = null;
                    WriteMessage("Close and set FTP connection to nothing.");
                }
                else {
                    WriteMessage("FTP connection was closed already.");
                }
            }
            catch (Exception ex) {
                WriteMessageDebug("CloseFtpConnection error: " + ex.Message);
            }
        }

        #region Zip util		

        /// <summary>
        /// Adds top-level files matching '*' plus the extension, or all files when it is empty, at
        /// the archive root. Returns true even when nothing matched, saving an empty archive; false
        /// when the folder is missing or any step throws.
        /// </summary>
        private static bool ZipFolder(string sourceFolder, string destFile, string extensionTrigger) {
            try {
                if (Directory.Exists(sourceFolder)) {
                    DirectoryInfo srcDir = new DirectoryInfo(sourceFolder);
                    FileInfo[] srcFiles;
                    if (!string.IsNullOrEmpty(extensionTrigger))
                        srcFiles = srcDir.GetFiles(string.Format("*{0}", extensionTrigger));
                    else
                        srcFiles = srcDir.GetFiles();

                    using (ZipFile zip = new ZipFile()) {
                        foreach (FileInfo file in srcFiles) {
                            string filePath = Path.Combine(sourceFolder, file.Name);
                            zip.AddFile(filePath, "");
                        }
                        zip.Save(destFile);

                        return true;
                    }
                }
                return false;
            }
            catch (Exception ex) {
                return false;
            }
        }

        #endregion
    }
}
